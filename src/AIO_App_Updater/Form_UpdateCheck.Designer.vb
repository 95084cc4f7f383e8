Namespace AIO_App_Updater
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form_UpdateCheck
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_UpdateCheck))
        Me.Panel_Download = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Label_Update = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label_Size = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnDownload = New System.Windows.Forms.Button()
        Me.Label_Speed = New System.Windows.Forms.Label()
        Me.Label_Downloaded = New System.Windows.Forms.Label()
        Me.Panel_CheckUpdate = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pb_Loading = New System.Windows.Forms.PictureBox()
        Me.Panel_Download.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel_CheckUpdate.SuspendLayout()
        Me.TableLayoutPanel7.SuspendLayout()
        CType(Me.pb_Loading, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel_Download
        '
        Me.Panel_Download.BackColor = System.Drawing.Color.Transparent
        Me.Panel_Download.Controls.Add(Me.TableLayoutPanel1)
        Me.Panel_Download.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_Download.Location = New System.Drawing.Point(0, 0)
        Me.Panel_Download.Name = "Panel_Download"
        Me.Panel_Download.Size = New System.Drawing.Size(468, 290)
        Me.Panel_Download.TabIndex = 21
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ProgressBar1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label_Update, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 23.79032!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 76.20968!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 37.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(468, 290)
        Me.TableLayoutPanel1.TabIndex = 13
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(4, 254)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(460, 32)
        Me.ProgressBar1.TabIndex = 21
        '
        'Label_Update
        '
        Me.Label_Update.BackColor = System.Drawing.SystemColors.Control
        Me.Label_Update.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_Update.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label_Update.Font = New System.Drawing.Font("Cambria", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Update.ForeColor = System.Drawing.Color.Red
        Me.Label_Update.Location = New System.Drawing.Point(4, 1)
        Me.Label_Update.Name = "Label_Update"
        Me.Label_Update.Size = New System.Drawing.Size(460, 59)
        Me.Label_Update.TabIndex = 10
        Me.Label_Update.Text = "Updater:"
        Me.Label_Update.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label_Size)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.btnDownload)
        Me.Panel1.Controls.Add(Me.Label_Speed)
        Me.Panel1.Controls.Add(Me.Label_Downloaded)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(2, 62)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(464, 187)
        Me.Panel1.TabIndex = 12
        '
        'Label_Size
        '
        Me.Label_Size.AutoSize = True
        Me.Label_Size.BackColor = System.Drawing.Color.Transparent
        Me.Label_Size.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label_Size.Font = New System.Drawing.Font("Cambria", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Size.ForeColor = System.Drawing.Color.Blue
        Me.Label_Size.Location = New System.Drawing.Point(11, 17)
        Me.Label_Size.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Size.Name = "Label_Size"
        Me.Label_Size.Padding = New System.Windows.Forms.Padding(30, 0, 0, 0)
        Me.Label_Size.Size = New System.Drawing.Size(70, 19)
        Me.Label_Size.TabIndex = 20
        Me.Label_Size.Text = "Size:"
        Me.Label_Size.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.BackColor = System.Drawing.Color.Red
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.btnCancel.ForeColor = System.Drawing.Color.White
        Me.btnCancel.Location = New System.Drawing.Point(242, 141)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(102, 41)
        Me.btnCancel.TabIndex = 17
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label2.Font = New System.Drawing.Font("Cambria", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Blue
        Me.Label2.Location = New System.Drawing.Point(10, 94)
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New System.Windows.Forms.Padding(30, 0, 0, 0)
        Me.Label2.Size = New System.Drawing.Size(379, 19)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Location: will be seen after choose where to save"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnDownload
        '
        Me.btnDownload.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDownload.BackColor = System.Drawing.Color.Green
        Me.btnDownload.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDownload.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.btnDownload.ForeColor = System.Drawing.Color.White
        Me.btnDownload.Location = New System.Drawing.Point(139, 141)
        Me.btnDownload.Margin = New System.Windows.Forms.Padding(0)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(102, 41)
        Me.btnDownload.TabIndex = 15
        Me.btnDownload.Text = "Download!"
        Me.btnDownload.UseVisualStyleBackColor = False
        '
        'Label_Speed
        '
        Me.Label_Speed.AutoSize = True
        Me.Label_Speed.BackColor = System.Drawing.Color.Transparent
        Me.Label_Speed.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label_Speed.Font = New System.Drawing.Font("Cambria", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Speed.ForeColor = System.Drawing.Color.Blue
        Me.Label_Speed.Location = New System.Drawing.Point(11, 40)
        Me.Label_Speed.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Speed.Name = "Label_Speed"
        Me.Label_Speed.Padding = New System.Windows.Forms.Padding(30, 0, 0, 0)
        Me.Label_Speed.Size = New System.Drawing.Size(316, 19)
        Me.Label_Speed.TabIndex = 13
        Me.Label_Speed.Text = "Speed: will be seen after download start"
        Me.Label_Speed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label_Downloaded
        '
        Me.Label_Downloaded.AutoSize = True
        Me.Label_Downloaded.BackColor = System.Drawing.Color.Transparent
        Me.Label_Downloaded.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label_Downloaded.Font = New System.Drawing.Font("Cambria", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Downloaded.ForeColor = System.Drawing.Color.Blue
        Me.Label_Downloaded.Location = New System.Drawing.Point(11, 67)
        Me.Label_Downloaded.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Downloaded.Name = "Label_Downloaded"
        Me.Label_Downloaded.Padding = New System.Windows.Forms.Padding(30, 0, 0, 0)
        Me.Label_Downloaded.Size = New System.Drawing.Size(117, 19)
        Me.Label_Downloaded.TabIndex = 16
        Me.Label_Downloaded.Text = "Completed:"
        Me.Label_Downloaded.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel_CheckUpdate
        '
        Me.Panel_CheckUpdate.BackColor = System.Drawing.Color.Transparent
        Me.Panel_CheckUpdate.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel_CheckUpdate.Controls.Add(Me.TableLayoutPanel7)
        Me.Panel_CheckUpdate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_CheckUpdate.Location = New System.Drawing.Point(0, 0)
        Me.Panel_CheckUpdate.Name = "Panel_CheckUpdate"
        Me.Panel_CheckUpdate.Size = New System.Drawing.Size(468, 290)
        Me.Panel_CheckUpdate.TabIndex = 22
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel7.ColumnCount = 1
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.Label3, 0, 2)
        Me.TableLayoutPanel7.Controls.Add(Me.pb_Loading, 0, 1)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel7.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 3
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 17.01389!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 67.01389!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.97222!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(468, 290)
        Me.TableLayoutPanel7.TabIndex = 13
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 16.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.DimGray
        Me.Label1.Location = New System.Drawing.Point(1, 1)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(466, 48)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "WE ARE CHECKING FOR UPDATE"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 16.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.ForeColor = System.Drawing.Color.DimGray
        Me.Label3.Location = New System.Drawing.Point(1, 242)
        Me.Label3.Margin = New System.Windows.Forms.Padding(0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(466, 47)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Please Wait . . . ..."
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pb_Loading
        '
        Me.pb_Loading.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pb_Loading.Location = New System.Drawing.Point(171, 81)
        Me.pb_Loading.Margin = New System.Windows.Forms.Padding(0)
        Me.pb_Loading.Name = "pb_Loading"
        Me.pb_Loading.Size = New System.Drawing.Size(126, 129)
        Me.pb_Loading.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pb_Loading.TabIndex = 0
        Me.pb_Loading.TabStop = False
        '
        'Form_UpdateCheck
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(468, 290)
        Me.Controls.Add(Me.Panel_Download)
        Me.Controls.Add(Me.Panel_CheckUpdate)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_UpdateCheck"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form_Updates"
        Me.Panel_Download.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel_CheckUpdate.ResumeLayout(False)
        Me.TableLayoutPanel7.ResumeLayout(False)
        CType(Me.pb_Loading, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel_Download As Panel
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Label_Update As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label_Size As Label
    Friend WithEvents btnCancel As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents btnDownload As Button
    Friend WithEvents Label_Speed As Label
    Friend WithEvents Label_Downloaded As Label
    Friend WithEvents Panel_CheckUpdate As Panel
    Friend WithEvents TableLayoutPanel7 As TableLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents pb_Loading As PictureBox
    Friend WithEvents ProgressBar1 As ProgressBar
End Class
End Namespace
