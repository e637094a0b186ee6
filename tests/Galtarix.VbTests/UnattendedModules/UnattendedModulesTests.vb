Imports Microsoft.Win32
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.UnattendedModules

''' <summary>049's checks and displays that the unattended modules run between batches.</summary>
Public Class UnattendedModulesTests

    <Fact>
    Public Sub MemoryIsLowOnlyWhenTheFreePageFileIsBelowTheSetLimit()
        Dim oChecker As New LowMemoryChecker()
        ' The old value is read so the Finally block can restore it, or delete it when it was
        ' unset.
        Dim oOld As Object = AscentInfo.GetRegistrySetting("LowMemoryLimit", Nothing, True)
        Try
            ' With the existing setting, the check reports that memory is not low.
            Assert.False(oChecker.LowMemoryCheck(Nothing))
            ' Once the limit is set to 100, the check reports low memory.
            AscentInfo.SetRegistrySetting("LowMemoryLimit", "100", True)
            Assert.True(oChecker.LowMemoryCheck(Nothing))
        Finally
            Using oKey As RegistryKey = Registry.LocalMachine.CreateSubKey(AscentInfo.AscentHKLM)
                If oOld Is Nothing Then oKey.DeleteValue("LowMemoryLimit", False) Else oKey.SetValue("LowMemoryLimit", oOld)
            End Using
        End Try
    End Sub

    <Fact>
    Public Sub TheLogListShowsWholeTimedLinesAndKeepsTheLastOnes()
        Using oList As New ListBox()
            ' The listener writes into the list box held by the shared ApplicationState instance;
            ' AutoScrollLog makes it select the last line.
            ApplicationState.Instance.LogListBox = oList
            ApplicationState.Instance.AutoScrollLog = True
            Dim oListener As New ListLogTraceListener()
            ' The "DefaultSource" write is dropped. The later partial writes are held until
            ' WriteLine, which adds one whole line ending "Batch B1" after a time prefix.
            oListener.Write("DefaultSource")
            oListener.Write("Batch ")
            oListener.WriteLine("B1")
            Assert.EndsWith("   Batch B1", CStr(oList.Items(0)))
            Assert.DoesNotContain("DefaultSource", CStr(oList.Items(0)))

            ' With "B1" first and then 250 more lines, 251 are written but only 201 are kept: the
            ' oldest are dropped, and "250" ends up at index 200, selected.
            For n As Integer = 1 To 250
                oListener.WriteLine(CStr(n))
            Next
            Assert.Equal(201, oList.Items.Count)
            Assert.EndsWith("   250", CStr(oList.Items(200)))
            Assert.Equal(200, oList.SelectedIndex)
        End Using
    End Sub
End Class
