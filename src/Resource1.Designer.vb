Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to Resource1.resx: one string a firmware image, read by
    ''' modFile.ReadResource.
    ''' </summary>
    Friend Class Resource1

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("DWR_R01D_Updater_for_User.Resource1", GetType(Resource1).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property Channel_Plan_CE33_38__V2_100825A() As String
            Get
                Return ResourceManager.GetString("Channel_Plan_CE33_38__V2_100825A")
            End Get
        End Property

        Friend Shared ReadOnly Property Channel_Plan_CE42_48__V2_100517A() As String
            Get
                Return ResourceManager.GetString("Channel_Plan_CE42_48__V2_100517A")
            End Get
        End Property

        Friend Shared ReadOnly Property Channel_Plan_CE51_57__V2_100825A() As String
            Get
                Return ResourceManager.GetString("Channel_Plan_CE51_57__V2_100825A")
            End Get
        End Property

        Friend Shared ReadOnly Property Channel_Plan_CE62_67__V2_091120A() As String
            Get
                Return ResourceManager.GetString("Channel_Plan_CE62_67__V2_091120A")
            End Get
        End Property

        Friend Shared ReadOnly Property Channel_Plan_J_1234B__V2_091211A() As String
            Get
                Return ResourceManager.GetString("Channel_Plan_J_1234B__V2_091211A")
            End Get
        End Property

        Friend Shared ReadOnly Property Channel_Plan_U14_25__V2_091120A() As String
            Get
                Return ResourceManager.GetString("Channel_Plan_U14_25__V2_091120A")
            End Get
        End Property

        Friend Shared ReadOnly Property Channel_Plan_U30_41__V2_091124A() As String
            Get
                Return ResourceManager.GetString("Channel_Plan_U30_41__V2_091124A")
            End Get
        End Property

        Friend Shared ReadOnly Property Channel_Plan_U42_51__V2_091120A() As String
            Get
                Return ResourceManager.GetString("Channel_Plan_U42_51__V2_091120A")
            End Get
        End Property

        Friend Shared ReadOnly Property DWR_R01D_CPU_V1_10_110128A() As String
            Get
                Return ResourceManager.GetString("DWR_R01D_CPU_V1_10_110128A")
            End Get
        End Property

        Friend Shared ReadOnly Property DWR_R01D_FPGA_100205A() As String
            Get
                Return ResourceManager.GetString("DWR_R01D_FPGA_100205A")
            End Get
        End Property

        Friend Shared ReadOnly Property DWR_R01D_RM_110121A() As String
            Get
                Return ResourceManager.GetString("DWR_R01D_RM_110121A")
            End Get
        End Property

    End Class
End Namespace
