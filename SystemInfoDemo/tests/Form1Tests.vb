''' <summary>
''' Drives a shown Form1 through controls looked up by name, checking the default table selection,
''' the auto-refresh toggle, a Start click that lists a chosen table, and results that appear with
''' no click. Each test gets its form from Shown and disposes it at the end of its Using block.
''' Start is enabled only after auto refresh is unchecked, so the click test clears it first.
''' </summary>
Public Class Form1Tests
    ''' <summary>
    ''' Show is called so the form's Load work runs before any control is read.
    ''' </summary>
    Private Shared Function Shown() As Form1
        Dim form As New Form1()
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub OpensOnTheTcpConnectTableWithAutoRefresh()
        Using form As Form1 = Shown()
            Dim combo As ComboBox = form.Controls("Combo1")
            Assert.Equal(10, combo.Items.Count)
            Assert.Equal("TCP Connect Table Info", combo.SelectedItem.ToString())
            Assert.True(CType(form.Controls("AutoRefreshCheck"), CheckBox).Checked)
            Assert.False(form.Controls("Start").Enabled)

            CType(form.Controls("AutoRefreshCheck"), CheckBox).Checked = False
            Assert.True(form.Controls("Start").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub StartShowsTheSelectedTableAndReplacesItsRows()
        Using form As Form1 = Shown()
            CType(form.Controls("AutoRefreshCheck"), CheckBox).Checked = False
            Dim combo As ComboBox = form.Controls("Combo1")
            combo.SelectedIndex = combo.FindStringExact("IP Address Table Info")
            Dim results As ListBox = form.Controls("ResultsLst")

            CType(form.Controls("Start"), Button).PerformClick()
            Dim rows As String() = results.Items.Cast(Of String)().ToArray()
            Assert.Contains(rows, Function(row) row.Contains("127.0.0.1"))
            ' Every listed row must begin with five spaces.
            Assert.All(rows, Sub(row) Assert.StartsWith("     ", row))

            ' A second click must replace the rows rather than append to them, so the count stays
            ' equal to the first run's.
            CType(form.Controls("Start"), Button).PerformClick()
            Assert.Equal(rows.Length, results.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AutoRefreshFillsTheResultsWithNoClick()
        Using form As Form1 = Shown()
            Dim results As ListBox = form.Controls("ResultsLst")
            Dim deadline As Date = Now.AddSeconds(5)
            ' Polls for up to five seconds, pumping messages with DoEvents so the form's queued
            ' work can run on this thread.
            Do While results.Items.Count = 0 AndAlso Now < deadline
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            Assert.NotEmpty(results.Items)
        End Using
    End Sub
End Class
