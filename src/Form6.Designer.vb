<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form6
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
        DataGridView1 = New DataGridView()
        Column1 = New DataGridViewTextBoxColumn()
        Column2 = New DataGridViewTextBoxColumn()
        Column3 = New DataGridViewTextBoxColumn()
        Column4 = New DataGridViewTextBoxColumn()
        Column5 = New DataGridViewTextBoxColumn()
        Button1 = New Button()
        FolderBrowserDialog1 = New FolderBrowserDialog()
        Label1 = New Label()
        ToolTip1 = New ToolTip(components)
        Button2 = New Button()
        CType(DataGridView1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' DataGridView1
        ' 
        DataGridView1.AllowUserToAddRows = False
        DataGridView1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        DataGridView1.BackgroundColor = SystemColors.Control
        DataGridView1.BorderStyle = BorderStyle.None
        DataGridView1.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridView1.Columns.AddRange(New DataGridViewColumn() {Column1, Column2, Column3, Column4, Column5})
        DataGridView1.Location = New Point(8, 40)
        DataGridView1.Name = "DataGridView1"
        DataGridView1.Size = New Size(759, 449)
        DataGridView1.TabIndex = 0
        ToolTip1.SetToolTip(DataGridView1, "Visualizza il Codice Catastale di tutti i protocolli presenti in DOCFA")
        ' 
        ' Column1
        ' 
        Column1.HeaderText = "Codice"
        Column1.Name = "Column1"
        ' 
        ' Column2
        ' 
        Column2.HeaderText = "Comune"
        Column2.Name = "Column2"
        ' 
        ' Column3
        ' 
        Column3.HeaderText = "Codice Catastale"
        Column3.Name = "Column3"
        ' 
        ' Column4
        ' 
        Column4.HeaderText = "Data"
        Column4.Name = "Column4"
        ' 
        ' Column5
        ' 
        Column5.HeaderText = "Descrizione"
        Column5.Name = "Column5"
        ' 
        ' Button1
        ' 
        Button1.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Button1.BackColor = Color.Honeydew
        Button1.Location = New Point(8, 495)
        Button1.Name = "Button1"
        Button1.Size = New Size(273, 26)
        Button1.TabIndex = 1
        Button1.Text = "Confermare i Comuni visualizzati in elenco..."
        ToolTip1.SetToolTip(Button1, "Uscire con il tasto destro e riavviare OK_GeoPlanimetrie")
        Button1.UseVisualStyleBackColor = False
        ' 
        ' Label1
        ' 
        Label1.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Label1.BackColor = Color.Gainsboro
        Label1.Location = New Point(143, 2)
        Label1.Name = "Label1"
        Label1.Size = New Size(624, 34)
        Label1.TabIndex = 2
        Label1.Text = "CARTELLA WK DOCFA"
        Label1.TextAlign = ContentAlignment.MiddleLeft
        ToolTip1.SetToolTip(Label1, "Cartella di lavoro DOCFA ... (se diversa cliccare pulsante a destra..)")
        ' 
        ' Button2
        ' 
        Button2.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Button2.BackColor = Color.Gainsboro
        Button2.Location = New Point(2, 1)
        Button2.Name = "Button2"
        Button2.Size = New Size(141, 35)
        Button2.TabIndex = 3
        Button2.Text = "Leggi Cartella workDOCFA"
        Button2.UseVisualStyleBackColor = False
        ' 
        ' Form6
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(773, 533)
        Controls.Add(Button2)
        Controls.Add(Label1)
        Controls.Add(Button1)
        Controls.Add(DataGridView1)
        Font = New Font("Microsoft Sans Serif", 10F, FontStyle.Regular, GraphicsUnit.Point)
        ForeColor = Color.Black
        Name = "Form6"
        StartPosition = FormStartPosition.CenterScreen
        Text = "Form6"
        CType(DataGridView1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend DataGridView1 As DataGridView
    Private WithEvents Button1 As Button
    Friend FolderBrowserDialog1 As FolderBrowserDialog
    Friend Label1 As Label
    Private ToolTip1 As ToolTip
    Private WithEvents Button2 As Button
    Friend Column1 As DataGridViewTextBoxColumn
    Friend Column2 As DataGridViewTextBoxColumn
    Friend Column3 As DataGridViewTextBoxColumn
    Friend Column4 As DataGridViewTextBoxColumn
    Friend Column5 As DataGridViewTextBoxColumn
End Class
