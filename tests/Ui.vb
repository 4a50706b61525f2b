<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCaseOrderer("Tests.ByName", "Tests")>

''' <summary>
''' Runs test steps on the one thread that owns the updater's form, as its message loop would, and
''' answers each message box the steps show.
''' </summary>
Module Ui

    Private ReadOnly work As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private worker As Thread

    ''' <summary>
    ''' The form's default instance on the form's thread; My.Forms keeps one a thread.
    ''' </summary>
    Public Form As FrmMain

    ''' <summary>
    ''' Runs action on the form's thread, the form shown first, and returns the text of every
    ''' message box it showed; each box is closed as OK would close it.
    ''' </summary>
    Public Function Run(ByVal action As Action) As List(Of String)
        If worker Is Nothing Then
            worker = New Thread(Sub()
                                    Do
                                        work.Take()()
                                    Loop
                                End Sub)
            worker.IsBackground = True
            worker.SetApartmentState(ApartmentState.STA)
            worker.Start()
        End If
        Dim boxes As New List(Of String)
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim()
        work.Add(Sub()
                     Dim closer As New System.Windows.Forms.Timer With {.Interval = 100}
                     AddHandler closer.Tick, Sub() CloseBoxes(boxes)
                     closer.Start()
                     Try
                         If Form Is Nothing Then
                             Form = Global.DWR_R01D_Updater_for_User.My.MyProject.Forms.FrmMain
                             Form.Show()
                             Application.DoEvents()
                         End If
                         action()
                     Catch ex As Exception
                         failure = ex
                     End Try
                     closer.Dispose()
                     done.Set()
                 End Sub)
        done.Wait()
        If failure IsNot Nothing Then Throw New Exception("failed on the form's thread", failure)
        Return boxes
    End Function

    Private Sub CloseBoxes(ByVal boxes As List(Of String))
        For Each box As System.Windows.Forms.Form In Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
            If box.GetType().Name = "MessageBoxForm" Then
                boxes.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                box.Close()
            End If
        Next
    End Sub

    ''' <summary>Raises a control's event through its protected On... method.</summary>
    Public Sub Raise(ByVal target As Control, ByVal onEvent As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {e})
    End Sub

End Module

''' <summary>Runs the tests of a class in the order of their names.</summary>
Public Class ByName
    Implements ITestCaseOrderer

    Public Function OrderTestCases(Of TTestCase As ITestCase)(ByVal testCases As IEnumerable(Of TTestCase)) As IEnumerable(Of TTestCase) Implements ITestCaseOrderer.OrderTestCases
        Return testCases.OrderBy(Function(c) c.TestMethod.Method.Name)
    End Function

End Class

''' <summary>
''' Started by the Exit test as a process of its own: opens the updater's form and presses Exit.
''' Exit's job ends the process with code 0, so code 3 means that it returned.
''' </summary>
Module ExitHost

    Function Main() As Integer
        Dim form As FrmMain = Global.DWR_R01D_Updater_for_User.My.MyProject.Forms.FrmMain
        form.Show()
        Console.WriteLine("shown: " & form.Text)
        form.BtnExit.PerformClick()
        Return 3
    End Function

End Module
