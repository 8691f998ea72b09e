<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        PictureBox1 = New PictureBox()
        dataGridView1 = New DataGridView()
        ToolTip1 = New ToolTip(components)
        Button3 = New Button()
        Button2 = New Button()
        openFileDialog1 = New OpenFileDialog()
        TextBox1 = New TextBox()
        TextBox2 = New TextBox()
        Label1 = New Label()
        Label2 = New Label()
        Button1 = New Button()
        Button6 = New Button()
        GroupBox1 = New GroupBox()
        CType(PictureBox1, ComponentModel.ISupportInitialize).BeginInit()
        CType(dataGridView1, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox1.SuspendLayout()
        SuspendLayout()
        ' 
        ' PictureBox1
        ' 
        PictureBox1.Location = New Point(42, 406)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(273, 274)
        PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
        PictureBox1.TabIndex = 0
        PictureBox1.TabStop = False
        PictureBox1.Visible = False
        ' 
        ' dataGridView1
        ' 
        dataGridView1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        dataGridView1.BackgroundColor = SystemColors.Control
        dataGridView1.BorderStyle = BorderStyle.None
        dataGridView1.Location = New Point(9, 85)
        dataGridView1.Name = "dataGridView1"
        dataGridView1.RowHeadersWidth = 51
        dataGridView1.Size = New Size(1359, 300)
        dataGridView1.TabIndex = 1
        ' 
        ' Button3
        ' 
        Button3.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Button3.BackColor = Color.Gainsboro
        Button3.BackgroundImageLayout = ImageLayout.Stretch
        Button3.Cursor = Cursors.Hand
        Button3.Location = New Point(1302, 560)
        Button3.Name = "Button3"
        Button3.Size = New Size(93, 46)
        Button3.TabIndex = 3
        Button3.Text = "Esci"
        Button3.UseVisualStyleBackColor = False
        ' 
        ' Button2
        ' 
        Button2.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Button2.BackColor = Color.Gainsboro
        Button2.BackgroundImageLayout = ImageLayout.Stretch
        Button2.Cursor = Cursors.Hand
        Button2.Location = New Point(1302, 503)
        Button2.Name = "Button2"
        Button2.Size = New Size(93, 46)
        Button2.TabIndex = 3
        Button2.Text = "Ok Geo Vai a Docfa.."
        Button2.TextAlign = ContentAlignment.BottomCenter
        ToolTip1.SetToolTip(Button2, "Uscire per tornare a DOCFA")
        Button2.UseVisualStyleBackColor = False
        ' 
        ' openFileDialog1
        ' 
        ' 
        ' TextBox1
        ' 
        TextBox1.Location = New Point(109, 16)
        TextBox1.Name = "TextBox1"
        TextBox1.Size = New Size(548, 23)
        TextBox1.TabIndex = 1
        TextBox1.Text = "prova.png"
        ' 
        ' TextBox2
        ' 
        TextBox2.Location = New Point(109, 45)
        TextBox2.Name = "TextBox2"
        TextBox2.Size = New Size(370, 23)
        TextBox2.TabIndex = 2
        TextBox2.Text = "0,10"
        ' 
        ' Label1
        ' 
        Label1.Location = New Point(1, 14)
        Label1.Name = "Label1"
        Label1.RightToLeft = RightToLeft.Yes
        Label1.Size = New Size(103, 34)
        Label1.TabIndex = 3
        Label1.Text = "Immagine Planimetria"
        ' 
        ' Label2
        ' 
        Label2.Location = New Point(2, 47)
        Label2.Name = "Label2"
        Label2.RightToLeft = RightToLeft.Yes
        Label2.Size = New Size(103, 34)
        Label2.TabIndex = 4
        Label2.Text = "Scala "
        ' 
        ' Button1
        ' 
        Button1.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Button1.BackColor = Color.Gainsboro
        Button1.BackgroundImageLayout = ImageLayout.Stretch
        Button1.Cursor = Cursors.Hand
        Button1.Location = New Point(1302, 12)
        Button1.Name = "Button1"
        Button1.Size = New Size(93, 46)
        Button1.TabIndex = 5
        Button1.Text = "Ok Geo Aggiorni.."
        Button1.TextAlign = ContentAlignment.BottomCenter
        ToolTip1.SetToolTip(Button1, "Uscire per tornare a DOCFA")
        Button1.UseVisualStyleBackColor = False
        ' 
        ' Button6
        ' 
        Button6.BackColor = Color.Gainsboro
        Button6.ImageAlign = ContentAlignment.TopLeft
        Button6.Location = New Point(7, 14)
        Button6.Name = "Button6"
        Button6.Size = New Size(39, 65)
        Button6.TabIndex = 7
        ToolTip1.SetToolTip(Button6, "Per salvare immagine planimetria inserire il Foglio viene salvata l'immagine del..")
        Button6.UseVisualStyleBackColor = False
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(Button6)
        GroupBox1.Controls.Add(TextBox2)
        GroupBox1.Controls.Add(TextBox1)
        GroupBox1.Controls.Add(Label1)
        GroupBox1.Controls.Add(Label2)
        GroupBox1.Location = New Point(217, 406)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(205, 128)
        GroupBox1.TabIndex = 8
        GroupBox1.TabStop = False
        GroupBox1.Text = "Scala planimetria"
        ' 
        ' Form1
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = SystemColors.Control
        ClientSize = New Size(1407, 625)
        Controls.Add(Button1)
        Controls.Add(Button3)
        Controls.Add(Button2)
        Controls.Add(GroupBox1)
        Controls.Add(dataGridView1)
        Controls.Add(PictureBox1)
        Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point)
        ForeColor = Color.Black
        Name = "Form1"
        StartPosition = FormStartPosition.CenterScreen
        Text = "DOCFA Protocolli presenti.....-Building"
        WindowState = FormWindowState.Maximized
        CType(PictureBox1, ComponentModel.ISupportInitialize).EndInit()
        CType(dataGridView1, ComponentModel.ISupportInitialize).EndInit()
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        ResumeLayout(False)
    End Sub

    Friend PictureBox1 As PictureBox
    Friend dataGridView1 As DataGridView
    Private ToolTip1 As ToolTip
    Private WithEvents Button3 As Button
    Private WithEvents Button2 As Button
    Private openFileDialog1 As OpenFileDialog
    Friend TextBox1 As TextBox
    Private TextBox2 As TextBox
    Private Label1 As Label
    Private Label2 As Label
    Private WithEvents Button1 As Button
    Private Button6 As Button
    Friend GroupBox1 As GroupBox
End Class
