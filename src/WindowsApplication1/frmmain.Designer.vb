Namespace WindowsApplication1
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmmain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmmain))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.lststatus = New System.Windows.Forms.ListBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnstart = New System.Windows.Forms.Button()
        Me.btnclear = New System.Windows.Forms.Button()
        Me.btnimport = New System.Windows.Forms.Button()
        Me.txturlslist = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnopenpinglist = New System.Windows.Forms.Button()
        Me.txtpingfile = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.opnfldlg = New System.Windows.Forms.OpenFileDialog()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.tmrthread = New System.Windows.Forms.Timer(Me.components)
        Me.lblthreadno = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.threadnobar = New System.Windows.Forms.TrackBar()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.threadnobar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblthreadno)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label4)
        Me.SplitContainer1.Panel1.Controls.Add(Me.threadnobar)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lststatus)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label3)
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnstart)
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnclear)
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnimport)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txturlslist)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnopenpinglist)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtpingfile)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.WebBrowser1)
        Me.SplitContainer1.Size = New System.Drawing.Size(822, 496)
        Me.SplitContainer1.SplitterDistance = 420
        Me.SplitContainer1.TabIndex = 0
        '
        'lststatus
        '
        Me.lststatus.FormattingEnabled = True
        Me.lststatus.Location = New System.Drawing.Point(38, 407)
        Me.lststatus.Name = "lststatus"
        Me.lststatus.Size = New System.Drawing.Size(332, 69)
        Me.lststatus.TabIndex = 19
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(35, 376)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 13)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Status:"
        '
        'btnstart
        '
        Me.btnstart.Location = New System.Drawing.Point(295, 310)
        Me.btnstart.Name = "btnstart"
        Me.btnstart.Size = New System.Drawing.Size(75, 35)
        Me.btnstart.TabIndex = 17
        Me.btnstart.Text = "Start"
        Me.btnstart.UseVisualStyleBackColor = True
        '
        'btnclear
        '
        Me.btnclear.Location = New System.Drawing.Point(295, 217)
        Me.btnclear.Name = "btnclear"
        Me.btnclear.Size = New System.Drawing.Size(75, 23)
        Me.btnclear.TabIndex = 16
        Me.btnclear.Text = "Clear"
        Me.btnclear.UseVisualStyleBackColor = True
        '
        'btnimport
        '
        Me.btnimport.Location = New System.Drawing.Point(295, 266)
        Me.btnimport.Name = "btnimport"
        Me.btnimport.Size = New System.Drawing.Size(75, 23)
        Me.btnimport.TabIndex = 15
        Me.btnimport.Text = "Import urls"
        Me.btnimport.UseVisualStyleBackColor = True
        '
        'txturlslist
        '
        Me.txturlslist.Location = New System.Drawing.Point(38, 208)
        Me.txturlslist.Multiline = True
        Me.txturlslist.Name = "txturlslist"
        Me.txturlslist.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txturlslist.Size = New System.Drawing.Size(234, 137)
        Me.txturlslist.TabIndex = 14
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(108, 192)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "URLs list to ping"
        '
        'btnopenpinglist
        '
        Me.btnopenpinglist.Location = New System.Drawing.Point(295, 45)
        Me.btnopenpinglist.Name = "btnopenpinglist"
        Me.btnopenpinglist.Size = New System.Drawing.Size(75, 23)
        Me.btnopenpinglist.TabIndex = 12
        Me.btnopenpinglist.Text = "Open"
        Me.btnopenpinglist.UseVisualStyleBackColor = True
        '
        'txtpingfile
        '
        Me.txtpingfile.Location = New System.Drawing.Point(138, 45)
        Me.txtpingfile.Name = "txtpingfile"
        Me.txtpingfile.Size = New System.Drawing.Size(134, 20)
        Me.txtpingfile.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(35, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Choose PingList file:"
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(398, 496)
        Me.WebBrowser1.TabIndex = 0
        Me.WebBrowser1.Url = New System.Uri("http://www.google.com", System.UriKind.Absolute)
        '
        'opnfldlg
        '
        Me.opnfldlg.FileName = ""
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'tmrthread
        '
        Me.tmrthread.Interval = 1000
        '
        'lblthreadno
        '
        Me.lblthreadno.AutoSize = True
        Me.lblthreadno.Location = New System.Drawing.Point(269, 100)
        Me.lblthreadno.Name = "lblthreadno"
        Me.lblthreadno.Size = New System.Drawing.Size(13, 13)
        Me.lblthreadno.TabIndex = 25
        Me.lblthreadno.Text = "1"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(135, 100)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(128, 13)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "No. of threads to pinger:"
        '
        'threadnobar
        '
        Me.threadnobar.Location = New System.Drawing.Point(138, 129)
        Me.threadnobar.Maximum = 500
        Me.threadnobar.Minimum = 1
        Me.threadnobar.Name = "threadnobar"
        Me.threadnobar.Size = New System.Drawing.Size(144, 45)
        Me.threadnobar.TabIndex = 23
        Me.threadnobar.Value = 1
        '
        'frmmain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(822, 496)
        Me.Controls.Add(Me.SplitContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmmain"
        Me.Text = "Pinger"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.threadnobar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lststatus As System.Windows.Forms.ListBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnstart As System.Windows.Forms.Button
    Friend WithEvents btnclear As System.Windows.Forms.Button
    Friend WithEvents btnimport As System.Windows.Forms.Button
    Friend WithEvents txturlslist As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnopenpinglist As System.Windows.Forms.Button
    Friend WithEvents txtpingfile As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents opnfldlg As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents tmrthread As System.Windows.Forms.Timer
    Friend WithEvents lblthreadno As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents threadnobar As System.Windows.Forms.TrackBar
End Class
End Namespace
