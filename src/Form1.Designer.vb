<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnprovjeri = New System.Windows.Forms.Button()
        Me.progres = New System.Windows.Forms.ProgressBar()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lbDoci = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.lbOpis = New System.Windows.Forms.Label()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.SuspendLayout()
        '
        'btnprovjeri
        '
        Me.btnprovjeri.Location = New System.Drawing.Point(170, 30)
        Me.btnprovjeri.Name = "btnprovjeri"
        Me.btnprovjeri.Size = New System.Drawing.Size(141, 28)
        Me.btnprovjeri.TabIndex = 0
        Me.btnprovjeri.Text = "Provjeri nadogradnju"
        Me.btnprovjeri.UseVisualStyleBackColor = True
        '
        'progres
        '
        Me.progres.Location = New System.Drawing.Point(121, 122)
        Me.progres.Name = "progres"
        Me.progres.Size = New System.Drawing.Size(190, 13)
        Me.progres.TabIndex = 4
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.FlatAppearance.BorderSize = 0
        Me.btnClose.Location = New System.Drawing.Point(170, 66)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(141, 28)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Odustani"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lbDoci
        '
        Me.lbDoci.BackColor = System.Drawing.Color.Transparent
        Me.lbDoci.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lbDoci.Location = New System.Drawing.Point(249, 105)
        Me.lbDoci.Name = "lbDoci"
        Me.lbDoci.Size = New System.Drawing.Size(60, 13)
        Me.lbDoci.TabIndex = 6
        Me.lbDoci.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(170, 9)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(139, 13)
        Me.LinkLabel1.TabIndex = 7
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Šta je novo u nadogradnji ?"
        '
        'lbOpis
        '
        Me.lbOpis.BackColor = System.Drawing.Color.Transparent
        Me.lbOpis.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lbOpis.Location = New System.Drawing.Point(118, 105)
        Me.lbOpis.Name = "lbOpis"
        Me.lbOpis.Size = New System.Drawing.Size(125, 13)
        Me.lbOpis.TabIndex = 5
        '
        'BackgroundWorker1
        '
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(316, 141)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.lbDoci)
        Me.Controls.Add(Me.lbOpis)
        Me.Controls.Add(Me.progres)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnprovjeri)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "drabeRauriranje 1.0 - Nadogradnja"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnprovjeri As System.Windows.Forms.Button
    Friend WithEvents progres As System.Windows.Forms.ProgressBar
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lbDoci As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents lbOpis As System.Windows.Forms.Label
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker

End Class
