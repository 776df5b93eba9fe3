Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.AxSKSystemInfo = New AxSKSYSTEMINFOLib.AxSKSystemInfo
        Me.AutoRefreshCheck = New System.Windows.Forms.CheckBox
        Me.Start = New System.Windows.Forms.Button
        Me.Combo1 = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ResultsLst = New System.Windows.Forms.ListBox
        CType(Me.AxSKSystemInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'AxSKSystemInfo
        '
        Me.AxSKSystemInfo.Enabled = True
        Me.AxSKSystemInfo.Location = New System.Drawing.Point(344, 8)
        Me.AxSKSystemInfo.Name = "AxSKSystemInfo"
        Me.AxSKSystemInfo.OcxState = CType(resources.GetObject("AxSKSystemInfo.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxSKSystemInfo.Size = New System.Drawing.Size(32, 32)
        Me.AxSKSystemInfo.TabIndex = 0
        '
        'AutoRefreshCheck
        '
        Me.AutoRefreshCheck.Checked = True
        Me.AutoRefreshCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AutoRefreshCheck.Location = New System.Drawing.Point(200, 24)
        Me.AutoRefreshCheck.Name = "AutoRefreshCheck"
        Me.AutoRefreshCheck.Size = New System.Drawing.Size(136, 24)
        Me.AutoRefreshCheck.TabIndex = 1
        Me.AutoRefreshCheck.Text = "Refresh Automatically"
        '
        'Start
        '
        Me.Start.Location = New System.Drawing.Point(381, 25)
        Me.Start.Name = "Start"
        Me.Start.TabIndex = 2
        Me.Start.Text = "Start"
        '
        'Combo1
        '
        Me.Combo1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Combo1.Location = New System.Drawing.Point(16, 26)
        Me.Combo1.Name = "Combo1"
        Me.Combo1.Size = New System.Drawing.Size(168, 21)
        Me.Combo1.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Information:"
        '
        'ResultsLst
        '
        Me.ResultsLst.Location = New System.Drawing.Point(16, 56)
        Me.ResultsLst.Name = "ResultsLst"
        Me.ResultsLst.Size = New System.Drawing.Size(440, 199)
        Me.ResultsLst.TabIndex = 5
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(472, 273)
        Me.Controls.Add(Me.ResultsLst)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Combo1)
        Me.Controls.Add(Me.Start)
        Me.Controls.Add(Me.AutoRefreshCheck)
        Me.Controls.Add(Me.AxSKSystemInfo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "System Info Demo"
        CType(Me.AxSKSystemInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents AutoRefreshCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Start As System.Windows.Forms.Button
    Friend WithEvents Combo1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ResultsLst As System.Windows.Forms.ListBox
    Friend WithEvents AxSKSystemInfo As AxSKSYSTEMINFOLib.AxSKSystemInfo

End Class
