<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits JK_Bibliotekax_3_5.Form_Pusta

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DGV_STATUS_ILE_CellStyle As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DGV_Data_EXP_CellStyle As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DGV_Dokument_CellStyle As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DGV_Data_CellStyle As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DGV_Netto_CellStyle As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DGV_Vat_CellStyle As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.RadioButton_Po_Akronimie = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Po_NIPie = New System.Windows.Forms.RadioButton()
        Me.CheckBox_Zakladac_KNT = New System.Windows.Forms.CheckBox()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.ComboBox_Waluta = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CheckBox_Kurs_Reczny = New System.Windows.Forms.CheckBox()
        Me.Button_WczytajArkusz = New System.Windows.Forms.Button()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DTP_Do = New System.Windows.Forms.DateTimePicker()
        Me.DTP_Od = New System.Windows.Forms.DateTimePicker()
        Me.RB_Tak = New System.Windows.Forms.RadioButton()
        Me.RB_Data = New System.Windows.Forms.RadioButton()
        Me.RB_Nie = New System.Windows.Forms.RadioButton()
        Me.DGV_ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Exp = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DGV_STATUS_ILE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Data_EXP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Dokument = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_DATA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Konto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Netto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_VAT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Akronim = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_NIP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(176, 232)
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zapisz.BackgroundImage = CType(resources.GetObject("Button_Zapisz.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zapisz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zapisz.Enabled = False
        Me.Button_Zapisz.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Zapisz.Image = CType(resources.GetObject("Button_Zapisz.Image"), System.Drawing.Image)
        Me.Button_Zapisz.Location = New System.Drawing.Point(29, 479)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(585, 58)
        Me.Button_Zapisz.TabIndex = 78
        Me.Button_Zapisz.Text = "Rozpocznij import"
        Me.Button_Zapisz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Zapisz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zapisz.UseVisualStyleBackColor = True
        '
        'RadioButton_Po_Akronimie
        '
        Me.RadioButton_Po_Akronimie.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadioButton_Po_Akronimie.AutoSize = True
        Me.RadioButton_Po_Akronimie.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton_Po_Akronimie.Location = New System.Drawing.Point(43, 268)
        Me.RadioButton_Po_Akronimie.Name = "RadioButton_Po_Akronimie"
        Me.RadioButton_Po_Akronimie.Size = New System.Drawing.Size(298, 17)
        Me.RadioButton_Po_Akronimie.TabIndex = 83
        Me.RadioButton_Po_Akronimie.Text = "Identyfikacja po Akronimie, jak nie znaleziono to po NIP-ie"
        Me.RadioButton_Po_Akronimie.UseVisualStyleBackColor = False
        '
        'RadioButton_Po_NIPie
        '
        Me.RadioButton_Po_NIPie.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadioButton_Po_NIPie.AutoSize = True
        Me.RadioButton_Po_NIPie.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton_Po_NIPie.Checked = True
        Me.RadioButton_Po_NIPie.Location = New System.Drawing.Point(43, 298)
        Me.RadioButton_Po_NIPie.Name = "RadioButton_Po_NIPie"
        Me.RadioButton_Po_NIPie.Size = New System.Drawing.Size(301, 17)
        Me.RadioButton_Po_NIPie.TabIndex = 84
        Me.RadioButton_Po_NIPie.TabStop = True
        Me.RadioButton_Po_NIPie.Text = "Identyfikacja po NIP-ie, jak nie znaleziono to po Akronimie."
        Me.RadioButton_Po_NIPie.UseVisualStyleBackColor = False
        '
        'CheckBox_Zakladac_KNT
        '
        Me.CheckBox_Zakladac_KNT.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_Zakladac_KNT.AutoSize = True
        Me.CheckBox_Zakladac_KNT.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Zakladac_KNT.Checked = True
        Me.CheckBox_Zakladac_KNT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_Zakladac_KNT.Location = New System.Drawing.Point(43, 331)
        Me.CheckBox_Zakladac_KNT.Name = "CheckBox_Zakladac_KNT"
        Me.CheckBox_Zakladac_KNT.Size = New System.Drawing.Size(208, 17)
        Me.CheckBox_Zakladac_KNT.TabIndex = 85
        Me.CheckBox_Zakladac_KNT.Text = "Zakładać brakujących kontrahentów?"
        Me.CheckBox_Zakladac_KNT.UseVisualStyleBackColor = False
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DateTimePicker1.CustomFormat = "yyyy-MM-dd"
        Me.DateTimePicker1.Enabled = False
        Me.DateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePicker1.Location = New System.Drawing.Point(259, 363)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(79, 20)
        Me.DateTimePicker1.TabIndex = 86
        '
        'CheckBox2
        '
        Me.CheckBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox2.Location = New System.Drawing.Point(43, 366)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(154, 17)
        Me.CheckBox2.TabIndex = 87
        Me.CheckBox2.Text = "Stała data wpływu (zakup)"
        Me.CheckBox2.UseVisualStyleBackColor = False
        '
        'ComboBox_Waluta
        '
        Me.ComboBox_Waluta.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ComboBox_Waluta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Waluta.FormattingEnabled = True
        Me.ComboBox_Waluta.Items.AddRange(New Object() {"Sprzedaż", "Zakup"})
        Me.ComboBox_Waluta.Location = New System.Drawing.Point(29, 451)
        Me.ComboBox_Waluta.Name = "ComboBox_Waluta"
        Me.ComboBox_Waluta.Size = New System.Drawing.Size(332, 21)
        Me.ComboBox_Waluta.TabIndex = 91
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(26, 412)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(260, 13)
        Me.Label3.TabIndex = 90
        Me.Label3.Text = "Symbol kursu waluty dla pozycji z walutą inną niż PLN"
        '
        'CheckBox_Kurs_Reczny
        '
        Me.CheckBox_Kurs_Reczny.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_Kurs_Reczny.AutoSize = True
        Me.CheckBox_Kurs_Reczny.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Kurs_Reczny.Location = New System.Drawing.Point(29, 428)
        Me.CheckBox_Kurs_Reczny.Name = "CheckBox_Kurs_Reczny"
        Me.CheckBox_Kurs_Reczny.Size = New System.Drawing.Size(181, 17)
        Me.CheckBox_Kurs_Reczny.TabIndex = 92
        Me.CheckBox_Kurs_Reczny.Text = "Kurs ręczny (pobiera kurs z XL-a)"
        Me.CheckBox_Kurs_Reczny.UseVisualStyleBackColor = False
        '
        'Button_WczytajArkusz
        '
        Me.Button_WczytajArkusz.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_WczytajArkusz.BackgroundImage = CType(resources.GetObject("Button_WczytajArkusz.BackgroundImage"), System.Drawing.Image)
        Me.Button_WczytajArkusz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_WczytajArkusz.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_WczytajArkusz.Image = CType(resources.GetObject("Button_WczytajArkusz.Image"), System.Drawing.Image)
        Me.Button_WczytajArkusz.Location = New System.Drawing.Point(22, 12)
        Me.Button_WczytajArkusz.Name = "Button_WczytajArkusz"
        Me.Button_WczytajArkusz.Size = New System.Drawing.Size(592, 42)
        Me.Button_WczytajArkusz.TabIndex = 95
        Me.Button_WczytajArkusz.Text = "Wczytaj dane"
        Me.Button_WczytajArkusz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_WczytajArkusz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_WczytajArkusz.UseVisualStyleBackColor = True
        '
        'DGV
        '
        Me.DGV.AccessibleName = ""
        Me.DGV.AllowUserToAddRows = False
        Me.DGV.AllowUserToDeleteRows = False
        Me.DGV.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DGV.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DGV.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.DGV.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DGV.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.Orange
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGV_ID, Me.DGV_Exp, Me.DGV_STATUS_ILE, Me.DGV_Data_EXP, Me.DGV_Dokument, Me.DGV_DATA, Me.DGV_Konto, Me.DGV_Netto, Me.DGV_VAT, Me.DGV_Akronim, Me.DGV_NIP})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV.DefaultCellStyle = DataGridViewCellStyle2
        Me.DGV.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV.EnableHeadersVisualStyles = False
        Me.DGV.GridColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DGV.Location = New System.Drawing.Point(22, 60)
        Me.DGV.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.DGV.MultiSelect = False
        Me.DGV.Name = "DGV"
        Me.DGV.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DGV.RowHeadersVisible = False
        Me.DGV.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.Black
        Me.DGV.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.DGV.RowTemplate.Height = 18
        Me.DGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV.Size = New System.Drawing.Size(592, 188)
        Me.DGV.TabIndex = 96
        Me.DGV.VirtualMode = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.DTP_Do)
        Me.GroupBox1.Controls.Add(Me.DTP_Od)
        Me.GroupBox1.Controls.Add(Me.RB_Tak)
        Me.GroupBox1.Controls.Add(Me.RB_Data)
        Me.GroupBox1.Controls.Add(Me.RB_Nie)
        Me.GroupBox1.Location = New System.Drawing.Point(381, 268)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(233, 204)
        Me.GroupBox1.TabIndex = 97
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Filtrowanie dokumentów"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(61, 116)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(19, 13)
        Me.Label2.TabIndex = 92
        Me.Label2.Text = "do"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(61, 90)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(19, 13)
        Me.Label1.TabIndex = 91
        Me.Label1.Text = "od"
        '
        'DTP_Do
        '
        Me.DTP_Do.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DTP_Do.CustomFormat = "yyyy-MM-dd"
        Me.DTP_Do.Enabled = False
        Me.DTP_Do.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTP_Do.Location = New System.Drawing.Point(86, 110)
        Me.DTP_Do.Name = "DTP_Do"
        Me.DTP_Do.Size = New System.Drawing.Size(79, 20)
        Me.DTP_Do.TabIndex = 88
        '
        'DTP_Od
        '
        Me.DTP_Od.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DTP_Od.CustomFormat = "yyyy-MM-dd"
        Me.DTP_Od.Enabled = False
        Me.DTP_Od.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTP_Od.Location = New System.Drawing.Point(86, 84)
        Me.DTP_Od.Name = "DTP_Od"
        Me.DTP_Od.Size = New System.Drawing.Size(79, 20)
        Me.DTP_Od.TabIndex = 87
        '
        'RB_Tak
        '
        Me.RB_Tak.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RB_Tak.AutoSize = True
        Me.RB_Tak.BackColor = System.Drawing.Color.Transparent
        Me.RB_Tak.Location = New System.Drawing.Point(21, 160)
        Me.RB_Tak.Name = "RB_Tak"
        Me.RB_Tak.Size = New System.Drawing.Size(113, 17)
        Me.RB_Tak.TabIndex = 86
        Me.RB_Tak.Text = "pokaż już wysłane"
        Me.RB_Tak.UseVisualStyleBackColor = False
        '
        'RB_Data
        '
        Me.RB_Data.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RB_Data.AutoSize = True
        Me.RB_Data.BackColor = System.Drawing.Color.Transparent
        Me.RB_Data.Location = New System.Drawing.Point(21, 62)
        Me.RB_Data.Name = "RB_Data"
        Me.RB_Data.Size = New System.Drawing.Size(129, 17)
        Me.RB_Data.TabIndex = 85
        Me.RB_Data.Text = "NIE wysłane z okresu"
        Me.RB_Data.UseVisualStyleBackColor = False
        '
        'RB_Nie
        '
        Me.RB_Nie.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RB_Nie.AutoSize = True
        Me.RB_Nie.BackColor = System.Drawing.Color.Transparent
        Me.RB_Nie.Checked = True
        Me.RB_Nie.Location = New System.Drawing.Point(21, 30)
        Me.RB_Nie.Name = "RB_Nie"
        Me.RB_Nie.Size = New System.Drawing.Size(118, 17)
        Me.RB_Nie.TabIndex = 84
        Me.RB_Nie.TabStop = True
        Me.RB_Nie.Text = "pokaż NIE wysłane"
        Me.RB_Nie.UseVisualStyleBackColor = False
        '
        'DGV_ID
        '
        Me.DGV_ID.HeaderText = "ID"
        Me.DGV_ID.Name = "DGV_ID"
        Me.DGV_ID.ReadOnly = True
        Me.DGV_ID.Visible = False
        Me.DGV_ID.Width = 25
        '
        'DGV_Exp
        '
        Me.DGV_Exp.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Exp.HeaderText = "Exp."
        Me.DGV_Exp.Name = "DGV_Exp"
        Me.DGV_Exp.ReadOnly = True
        Me.DGV_Exp.Visible = False
        Me.DGV_Exp.Width = 37
        '
        'DGV_STATUS_ILE
        '
        Me.DGV_STATUS_ILE.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DGV_STATUS_ILE_CellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.DGV_STATUS_ILE.DefaultCellStyle = DGV_STATUS_ILE_CellStyle
        Me.DGV_STATUS_ILE.HeaderText = "Ile exp."
        Me.DGV_STATUS_ILE.Name = "DGV_STATUS_ILE"
        Me.DGV_STATUS_ILE.ReadOnly = True
        Me.DGV_STATUS_ILE.Visible = False
        Me.DGV_STATUS_ILE.Width = 54
        '
        'DGV_Data_EXP
        '
        Me.DGV_Data_EXP.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DGV_Data_EXP_CellStyle.Format = "d"
        DGV_Data_EXP_CellStyle.NullValue = Nothing
        DGV_Data_EXP_CellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_Data_EXP.DefaultCellStyle = DGV_Data_EXP_CellStyle
        Me.DGV_Data_EXP.HeaderText = "Data exp."
        Me.DGV_Data_EXP.Name = "DGV_Data_EXP"
        Me.DGV_Data_EXP.ReadOnly = True
        Me.DGV_Data_EXP.Visible = False
        Me.DGV_Data_EXP.Width = 67
        '
        'DGV_Dokument
        '
        Me.DGV_Dokument.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DGV_Dokument_CellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_Dokument.DefaultCellStyle = DGV_Dokument_CellStyle
        Me.DGV_Dokument.HeaderText = "Dokument"
        Me.DGV_Dokument.Name = "DGV_Dokument"
        Me.DGV_Dokument.ReadOnly = True
        '
        'DGV_DATA
        '
        Me.DGV_DATA.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DGV_Data_CellStyle.Format = "d"
        DGV_Data_CellStyle.NullValue = Nothing
        DGV_Data_CellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_DATA.DefaultCellStyle = DGV_Data_CellStyle
        Me.DGV_DATA.HeaderText = "Data"
        Me.DGV_DATA.Name = "DGV_DATA"
        Me.DGV_DATA.ReadOnly = True
        Me.DGV_DATA.Width = 58
        '
        'DGV_Konto
        '
        Me.DGV_Konto.HeaderText = "Konto"
        Me.DGV_Konto.Name = "DGV_Konto"
        Me.DGV_Konto.ReadOnly = True
        Me.DGV_Konto.Width = 64
        '
        'DGV_Netto
        '
        DGV_Netto_CellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.DGV_Netto.DefaultCellStyle = DGV_Netto_CellStyle
        Me.DGV_Netto.HeaderText = "Netto"
        Me.DGV_Netto.Name = "DGV_Netto"
        Me.DGV_Netto.ReadOnly = True
        Me.DGV_Netto.Width = 62
        '
        'DGV_VAT
        '
        DGV_Vat_CellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.DGV_VAT.DefaultCellStyle = DGV_Vat_CellStyle
        Me.DGV_VAT.HeaderText = "VAT"
        Me.DGV_VAT.Name = "DGV_VAT"
        Me.DGV_VAT.ReadOnly = True
        Me.DGV_VAT.Width = 55
        '
        'DGV_Akronim
        '
        Me.DGV_Akronim.HeaderText = "Akronim"
        Me.DGV_Akronim.Name = "DGV_Akronim"
        Me.DGV_Akronim.ReadOnly = True
        Me.DGV_Akronim.Width = 76
        '
        'DGV_NIP
        '
        Me.DGV_NIP.HeaderText = "NIP"
        Me.DGV_NIP.Name = "DGV_NIP"
        Me.DGV_NIP.ReadOnly = True
        Me.DGV_NIP.Width = 52
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(636, 569)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.DGV)
        Me.Controls.Add(Me.Button_WczytajArkusz)
        Me.Controls.Add(Me.CheckBox_Kurs_Reczny)
        Me.Controls.Add(Me.ComboBox_Waluta)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.DateTimePicker1)
        Me.Controls.Add(Me.CheckBox_Zakladac_KNT)
        Me.Controls.Add(Me.RadioButton_Po_NIPie)
        Me.Controls.Add(Me.RadioButton_Po_Akronimie)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(644, 596)
        Me.Name = "Form1"
        Me.Text = "Import VAT"
        Me.Controls.SetChildIndex(Me.Button_Zapisz, 0)
        Me.Controls.SetChildIndex(Me.RadioButton_Po_Akronimie, 0)
        Me.Controls.SetChildIndex(Me.RadioButton_Po_NIPie, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_Zakladac_KNT, 0)
        Me.Controls.SetChildIndex(Me.DateTimePicker1, 0)
        Me.Controls.SetChildIndex(Me.CheckBox2, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.ComboBox_Waluta, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_Kurs_Reczny, 0)
        Me.Controls.SetChildIndex(Me.Button_WczytajArkusz, 0)
        Me.Controls.SetChildIndex(Me.DGV, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Button_Zapisz As System.Windows.Forms.Button
    Friend WithEvents RadioButton_Po_Akronimie As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Po_NIPie As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBox_Zakladac_KNT As System.Windows.Forms.CheckBox
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox_Waluta As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CheckBox_Kurs_Reczny As System.Windows.Forms.CheckBox
    Public WithEvents Button_WczytajArkusz As System.Windows.Forms.Button
    Public WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DTP_Do As System.Windows.Forms.DateTimePicker
    Friend WithEvents DTP_Od As System.Windows.Forms.DateTimePicker
    Friend WithEvents RB_Tak As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Data As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Nie As System.Windows.Forms.RadioButton
    Friend WithEvents DGV_ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Exp As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DGV_STATUS_ILE As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Data_EXP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Dokument As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_DATA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Konto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Netto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_VAT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Akronim As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_NIP As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
