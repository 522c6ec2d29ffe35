Imports System.Windows.Forms

Public Class SelfTest
    ''' <summary>Closes every message box that opens while call runs, and returns their texts.</summary>
    Friend Shared Function CloseBoxes(ByVal call_ As Action) As List(Of String)
        Dim texts As New List(Of String)
        ' The Windows Forms timer ticks every 20 ms on the UI thread, and it can fire while a
        ' modal message box runs its own message loop inside call_.
        Dim closer As New Timer With {.Interval = 20}
        AddHandler closer.Tick, Sub()
                                    ' OpenForms is copied with ToList first because closing a form
                                    ' removes it from that collection during the loop.
                                    For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                        ' A form is treated as a message box only if it has a
                                        ' private instance field named msgbox_text; any other open
                                        ' form is left alone.
                                        Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                        If field IsNot Nothing Then
                                            texts.Add(CStr(field.GetValue(f)))
                                            f.Close()
                                        End If
                                    Next
                                End Sub
        closer.Start()
        Try
            call_()
        Finally
            ' The timer is stopped in Finally so it stops closing forms even when call_ throws.
            closer.Stop()
        End Try
        Return texts
    End Function

    <Fact>
    Public Sub TestRunsTheMaterialSelfTestToItsEnd()
        Dim h As New Host
        h.Ext.Execute(False)
        ' The assignment runs the work under test, so every box it raises is caught and closed
        ' here.
        Dim texts = CloseBoxes(Sub() h.Container.FindVariable("Notification").Variable.Value = "Test")
        Assert.DoesNotContain(texts, Function(t) t.StartsWith("Error while testing the unit."))
        Assert.DoesNotContain(texts, Function(t) t.Contains("Component Constants Test is not located"))
        Assert.DoesNotContain(texts, Function(t) t.StartsWith("calcprop"))
        ' A constant that comes back when a failure was expected is reported.
        texts = CloseBoxes(Sub() failedGetComponentConstant(h.Material("Feed1"), New String() {"molecularWeight"}, New String() {"Methane"}))
        ' Only the expected-failure check's own report is looked for; other texts in the list are
        ' ignored.
        Assert.Contains(texts, Function(t) t.Contains("should have failed"))
    End Sub
End Class
