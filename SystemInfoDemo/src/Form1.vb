' Shows network statistics tables picked from a combo box, one list line per table row. Form1_Load
' numbers the categories, and PushStart maps the chosen ID to one AxSKSystemInfo getter whose
' two-dimensional result is flattened into text. PushStart runs from the Start button or from each
' Timer1 tick, and the auto-refresh check box chooses between them.
Imports AxSKSYSTEMINFOLib

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each ID here must match a Case in PushStart, so a new category needs both an entry and a
        ' getter call.
        Combo1.Items.Add(New ComboItem(0, "Address Translation Table Info"))
        Combo1.Items.Add(New ComboItem(1, "ICMP Info"))
        Combo1.Items.Add(New ComboItem(2, "Interfaces Table Info"))
        Combo1.Items.Add(New ComboItem(3, "IP Address Table Info"))
        Combo1.Items.Add(New ComboItem(4, "IP Info"))
        Combo1.Items.Add(New ComboItem(5, "IP Routing Table Info"))
        Combo1.Items.Add(New ComboItem(6, "TCP Connect Table Info"))
        Combo1.Items.Add(New ComboItem(7, "TCP Info"))
        Combo1.Items.Add(New ComboItem(8, "UDP Connect Table Info"))
        Combo1.Items.Add(New ComboItem(9, "UDP Info"))

        ' With ten items this is index 6, which preselects TCP Connect Table Info.
        Combo1.SelectedIndex = Combo1.Items.Count - 4
    End Sub

    Private Sub Start_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Start.Click
        PushStart()
    End Sub

    Private Sub PushStart()
        ' Clearing first means each run, timer runs included, shows only the latest table.
        ResultsLst.Items.Clear()

        Dim i As Integer
        Dim j As Integer
        Dim FieldLBound As Long
        Dim RowUBound As Long
        Dim RowLBound As Long
        Dim FieldUBound As Long
        Dim RowText As String
        Dim TableInfo As Object

        ' A selection is required here, which the preselected index from Form1_Load provides.
        Dim MyID As Integer = CType(Combo1.SelectedItem, ComboItem).ID

        Select Case MyID
            Case 0
                AxSKSystemInfo.GetAddressTranslationTableInfo(TableInfo)
            Case 1
                AxSKSystemInfo.GetIcmpInfo(TableInfo)
            Case 2
                AxSKSystemInfo.GetInterfacesTableInfo(TableInfo)
            Case 3
                AxSKSystemInfo.GetIpAddressTableInfo(TableInfo)
            Case 4
                AxSKSystemInfo.GetIpInfo(TableInfo)
            Case 5
                AxSKSystemInfo.GetIpRoutingTableInfo(TableInfo)
            Case 6
                AxSKSystemInfo.GetTcpConnectTableInfo(TableInfo)
            Case 7
                AxSKSystemInfo.GetTcpInfo(TableInfo)
            Case 8
                AxSKSystemInfo.GetUdpConnectTableInfo(TableInfo)
            Case 9
                AxSKSystemInfo.GetUdpInfo(TableInfo)
        End Select

        ' The first dimension indexes rows and the second indexes fields, and the bounds are read
        ' rather than assumed to start at zero.
        RowLBound = LBound(TableInfo, 1)
        RowUBound = UBound(TableInfo, 1)
        FieldLBound = LBound(TableInfo, 2)
        FieldUBound = UBound(TableInfo, 2)

        For i = RowLBound To RowUBound
            RowText = ""
            For j = FieldLBound To FieldUBound
                ' Every field, the first included, gets five leading spaces, so fields "a" and "b"
                ' give "     a     b".
                RowText = RowText & "     " & TableInfo(i, j)
            Next
            ResultsLst.Items.Add(RowText)
        Next

    End Sub

    Private Sub AutoRefreshCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoRefreshCheck.CheckedChanged
        Timer1.Enabled = AutoRefreshCheck.Checked 'disable Start if auto refresh
        If AutoRefreshCheck.Checked Then
            Start.Enabled = False
        Else
            Start.Enabled = True
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Each tick rereads the current combo selection, so a changed category shows on the next
        ' tick.
        PushStart()
    End Sub

End Class
