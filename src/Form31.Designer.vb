<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form31
    Inherits JK_Bibliotekax_4.Form_Pusta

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form31))
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.Button_Odswiez = New System.Windows.Forms.Button()
        Me.Button_Towary_FiltrujKasuj = New System.Windows.Forms.Button()
        Me.Button_Towary_Filtruj = New System.Windows.Forms.Button()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.DGV_Towary = New System.Windows.Forms.DataGridView()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Generuj_EAN = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Kopiuj_EAN_NrKatalogowy = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Kopiuj_EAN_KDostawcy = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Kopiuj_EAN_Kod = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CheckBox_EditOnGrid = New System.Windows.Forms.CheckBox()
        Me.Button_Wczytaj = New System.Windows.Forms.Button()
        Me.Button_WykonajDzialania = New System.Windows.Forms.Button()
        Me.Button_Clear_Dzialania = New System.Windows.Forms.Button()
        Me.JK_CheckBox_Pomijaj_W_Optimie = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Button_Wczytaj_Z_Optimy = New System.Windows.Forms.Button()
        CType(Me.DGV_Towary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(26, 26)
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zapisz.BackgroundImage = CType(resources.GetObject("Button_Zapisz.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zapisz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zapisz.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Zapisz.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Zapisz.Image = CType(resources.GetObject("Button_Zapisz.Image"), System.Drawing.Image)
        Me.Button_Zapisz.Location = New System.Drawing.Point(1157, 646)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(156, 42)
        Me.Button_Zapisz.TabIndex = 113
        Me.Button_Zapisz.Text = "Generuj dokumenty"
        Me.Button_Zapisz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zapisz.UseVisualStyleBackColor = True
        '
        'Button_Odswiez
        '
        Me.Button_Odswiez.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_Odswiez.BackgroundImage = CType(resources.GetObject("Button_Odswiez.BackgroundImage"), System.Drawing.Image)
        Me.Button_Odswiez.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Odswiez.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Odswiez.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Odswiez.Image = CType(resources.GetObject("Button_Odswiez.Image"), System.Drawing.Image)
        Me.Button_Odswiez.Location = New System.Drawing.Point(12, 656)
        Me.Button_Odswiez.Name = "Button_Odswiez"
        Me.Button_Odswiez.Size = New System.Drawing.Size(35, 22)
        Me.Button_Odswiez.TabIndex = 128
        Me.Button_Odswiez.UseVisualStyleBackColor = True
        '
        'Button_Towary_FiltrujKasuj
        '
        Me.Button_Towary_FiltrujKasuj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Towary_FiltrujKasuj.BackgroundImage = CType(resources.GetObject("Button_Towary_FiltrujKasuj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Towary_FiltrujKasuj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Towary_FiltrujKasuj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Towary_FiltrujKasuj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Towary_FiltrujKasuj.Image = CType(resources.GetObject("Button_Towary_FiltrujKasuj.Image"), System.Drawing.Image)
        Me.Button_Towary_FiltrujKasuj.Location = New System.Drawing.Point(914, 656)
        Me.Button_Towary_FiltrujKasuj.Name = "Button_Towary_FiltrujKasuj"
        Me.Button_Towary_FiltrujKasuj.Size = New System.Drawing.Size(35, 22)
        Me.Button_Towary_FiltrujKasuj.TabIndex = 127
        Me.Button_Towary_FiltrujKasuj.UseVisualStyleBackColor = True
        '
        'Button_Towary_Filtruj
        '
        Me.Button_Towary_Filtruj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Towary_Filtruj.BackgroundImage = CType(resources.GetObject("Button_Towary_Filtruj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Towary_Filtruj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Towary_Filtruj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Towary_Filtruj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Towary_Filtruj.Image = CType(resources.GetObject("Button_Towary_Filtruj.Image"), System.Drawing.Image)
        Me.Button_Towary_Filtruj.Location = New System.Drawing.Point(873, 656)
        Me.Button_Towary_Filtruj.Name = "Button_Towary_Filtruj"
        Me.Button_Towary_Filtruj.Size = New System.Drawing.Size(35, 22)
        Me.Button_Towary_Filtruj.TabIndex = 126
        Me.Button_Towary_Filtruj.UseVisualStyleBackColor = True
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox2.Location = New System.Drawing.Point(53, 658)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(814, 20)
        Me.TextBox2.TabIndex = 125
        '
        'DGV_Towary
        '
        Me.DGV_Towary.AllowUserToAddRows = False
        Me.DGV_Towary.AllowUserToDeleteRows = False
        Me.DGV_Towary.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_Towary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Towary.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV_Towary.Location = New System.Drawing.Point(12, 85)
        Me.DGV_Towary.Name = "DGV_Towary"
        Me.DGV_Towary.RowHeadersVisible = False
        Me.DGV_Towary.RowTemplate.Height = 16
        Me.DGV_Towary.Size = New System.Drawing.Size(937, 555)
        Me.DGV_Towary.TabIndex = 129
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(952, 41)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(136, 13)
        Me.Label3.TabIndex = 143
        Me.Label3.Text = "Działania na liście towarów"
        '
        'Generuj_EAN
        '
        Me.Generuj_EAN.AutoSize = True
        Me.Generuj_EAN.BackColor = System.Drawing.Color.Transparent
        Me.Generuj_EAN.Checked = False
        Me.Generuj_EAN.EditMode = False
        Me.Generuj_EAN.Label_Text = "Generuj EAN"
        Me.Generuj_EAN.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.Generuj_EAN.Label_Text_DataPropertyName = Nothing
        Me.Generuj_EAN.Location = New System.Drawing.Point(15, 3)
        Me.Generuj_EAN.Name = "Generuj_EAN"
        Me.Generuj_EAN.Size = New System.Drawing.Size(319, 24)
        Me.Generuj_EAN.TabIndex = 148
        '
        'Kopiuj_EAN_NrKatalogowy
        '
        Me.Kopiuj_EAN_NrKatalogowy.AutoSize = True
        Me.Kopiuj_EAN_NrKatalogowy.BackColor = System.Drawing.Color.Transparent
        Me.Kopiuj_EAN_NrKatalogowy.Checked = False
        Me.Kopiuj_EAN_NrKatalogowy.EditMode = False
        Me.Kopiuj_EAN_NrKatalogowy.Label_Text = "Kopiuj EAN do nr.katalogowego"
        Me.Kopiuj_EAN_NrKatalogowy.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.Kopiuj_EAN_NrKatalogowy.Label_Text_DataPropertyName = Nothing
        Me.Kopiuj_EAN_NrKatalogowy.Location = New System.Drawing.Point(15, 93)
        Me.Kopiuj_EAN_NrKatalogowy.Name = "Kopiuj_EAN_NrKatalogowy"
        Me.Kopiuj_EAN_NrKatalogowy.Size = New System.Drawing.Size(319, 24)
        Me.Kopiuj_EAN_NrKatalogowy.TabIndex = 147
        '
        'Kopiuj_EAN_KDostawcy
        '
        Me.Kopiuj_EAN_KDostawcy.AutoSize = True
        Me.Kopiuj_EAN_KDostawcy.BackColor = System.Drawing.Color.Transparent
        Me.Kopiuj_EAN_KDostawcy.Checked = False
        Me.Kopiuj_EAN_KDostawcy.EditMode = False
        Me.Kopiuj_EAN_KDostawcy.Label_Text = "Kopiuj EAN do kodu u dostawcy"
        Me.Kopiuj_EAN_KDostawcy.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.Kopiuj_EAN_KDostawcy.Label_Text_DataPropertyName = Nothing
        Me.Kopiuj_EAN_KDostawcy.Location = New System.Drawing.Point(15, 63)
        Me.Kopiuj_EAN_KDostawcy.Name = "Kopiuj_EAN_KDostawcy"
        Me.Kopiuj_EAN_KDostawcy.Size = New System.Drawing.Size(319, 24)
        Me.Kopiuj_EAN_KDostawcy.TabIndex = 146
        '
        'Kopiuj_EAN_Kod
        '
        Me.Kopiuj_EAN_Kod.AutoSize = True
        Me.Kopiuj_EAN_Kod.BackColor = System.Drawing.Color.Transparent
        Me.Kopiuj_EAN_Kod.Checked = False
        Me.Kopiuj_EAN_Kod.EditMode = False
        Me.Kopiuj_EAN_Kod.Label_Text = "Kopiuj EAN do kodu towaru"
        Me.Kopiuj_EAN_Kod.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.Kopiuj_EAN_Kod.Label_Text_DataPropertyName = Nothing
        Me.Kopiuj_EAN_Kod.Location = New System.Drawing.Point(15, 33)
        Me.Kopiuj_EAN_Kod.Name = "Kopiuj_EAN_Kod"
        Me.Kopiuj_EAN_Kod.Size = New System.Drawing.Size(319, 24)
        Me.Kopiuj_EAN_Kod.TabIndex = 145
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.AutoScroll = True
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Kopiuj_EAN_Kod)
        Me.Panel1.Controls.Add(Me.Kopiuj_EAN_KDostawcy)
        Me.Panel1.Controls.Add(Me.Kopiuj_EAN_NrKatalogowy)
        Me.Panel1.Controls.Add(Me.Generuj_EAN)
        Me.Panel1.Location = New System.Drawing.Point(955, 57)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(358, 583)
        Me.Panel1.TabIndex = 142
        '
        'CheckBox_EditOnGrid
        '
        Me.CheckBox_EditOnGrid.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_EditOnGrid.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox_EditOnGrid.AutoSize = True
        Me.CheckBox_EditOnGrid.BackgroundImage = CType(resources.GetObject("CheckBox_EditOnGrid.BackgroundImage"), System.Drawing.Image)
        Me.CheckBox_EditOnGrid.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CheckBox_EditOnGrid.Checked = True
        Me.CheckBox_EditOnGrid.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_EditOnGrid.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_EditOnGrid.Location = New System.Drawing.Point(0, 546)
        Me.CheckBox_EditOnGrid.Name = "CheckBox_EditOnGrid"
        Me.CheckBox_EditOnGrid.Size = New System.Drawing.Size(90, 23)
        Me.CheckBox_EditOnGrid.TabIndex = 144
        Me.CheckBox_EditOnGrid.Text = "Edycja na liście"
        Me.CheckBox_EditOnGrid.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CheckBox_EditOnGrid.UseVisualStyleBackColor = True
        Me.CheckBox_EditOnGrid.Visible = False
        '
        'Button_Wczytaj
        '
        Me.Button_Wczytaj.BackgroundImage = CType(resources.GetObject("Button_Wczytaj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Wczytaj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Wczytaj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Wczytaj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Wczytaj.Image = CType(resources.GetObject("Button_Wczytaj.Image"), System.Drawing.Image)
        Me.Button_Wczytaj.Location = New System.Drawing.Point(12, 32)
        Me.Button_Wczytaj.Name = "Button_Wczytaj"
        Me.Button_Wczytaj.Size = New System.Drawing.Size(192, 47)
        Me.Button_Wczytaj.TabIndex = 145
        Me.Button_Wczytaj.Text = "Otwórz plik"
        Me.Button_Wczytaj.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Wczytaj.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Wczytaj.UseVisualStyleBackColor = True
        '
        'Button_WykonajDzialania
        '
        Me.Button_WykonajDzialania.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_WykonajDzialania.BackgroundImage = CType(resources.GetObject("Button_WykonajDzialania.BackgroundImage"), System.Drawing.Image)
        Me.Button_WykonajDzialania.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_WykonajDzialania.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_WykonajDzialania.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_WykonajDzialania.Image = CType(resources.GetObject("Button_WykonajDzialania.Image"), System.Drawing.Image)
        Me.Button_WykonajDzialania.Location = New System.Drawing.Point(995, 646)
        Me.Button_WykonajDzialania.Name = "Button_WykonajDzialania"
        Me.Button_WykonajDzialania.Size = New System.Drawing.Size(156, 42)
        Me.Button_WykonajDzialania.TabIndex = 148
        Me.Button_WykonajDzialania.Text = "Wykonaj działania"
        Me.Button_WykonajDzialania.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_WykonajDzialania.UseVisualStyleBackColor = True
        '
        'Button_Clear_Dzialania
        '
        Me.Button_Clear_Dzialania.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Clear_Dzialania.BackgroundImage = CType(resources.GetObject("Button_Clear_Dzialania.BackgroundImage"), System.Drawing.Image)
        Me.Button_Clear_Dzialania.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Clear_Dzialania.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Clear_Dzialania.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Clear_Dzialania.Location = New System.Drawing.Point(1204, 32)
        Me.Button_Clear_Dzialania.Name = "Button_Clear_Dzialania"
        Me.Button_Clear_Dzialania.Size = New System.Drawing.Size(109, 22)
        Me.Button_Clear_Dzialania.TabIndex = 149
        Me.Button_Clear_Dzialania.Text = "wyczyść działania"
        Me.Button_Clear_Dzialania.UseVisualStyleBackColor = True
        '
        'JK_CheckBox_Pomijaj_W_Optimie
        '
        Me.JK_CheckBox_Pomijaj_W_Optimie.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.JK_CheckBox_Pomijaj_W_Optimie.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox_Pomijaj_W_Optimie.Checked = False
        Me.JK_CheckBox_Pomijaj_W_Optimie.EditMode = False
        Me.JK_CheckBox_Pomijaj_W_Optimie.Label_Text = "Pomijaj towary istniejące w Optimie"
        Me.JK_CheckBox_Pomijaj_W_Optimie.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox_Pomijaj_W_Optimie.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox_Pomijaj_W_Optimie.Location = New System.Drawing.Point(774, 32)
        Me.JK_CheckBox_Pomijaj_W_Optimie.Name = "JK_CheckBox_Pomijaj_W_Optimie"
        Me.JK_CheckBox_Pomijaj_W_Optimie.Size = New System.Drawing.Size(175, 42)
        Me.JK_CheckBox_Pomijaj_W_Optimie.TabIndex = 158
        Me.JK_CheckBox_Pomijaj_W_Optimie.Visible = False
        '
        'Button_Wczytaj_Z_Optimy
        '
        Me.Button_Wczytaj_Z_Optimy.BackgroundImage = CType(resources.GetObject("Button_Wczytaj_Z_Optimy.BackgroundImage"), System.Drawing.Image)
        Me.Button_Wczytaj_Z_Optimy.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Wczytaj_Z_Optimy.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Wczytaj_Z_Optimy.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Wczytaj_Z_Optimy.Image = CType(resources.GetObject("Button_Wczytaj_Z_Optimy.Image"), System.Drawing.Image)
        Me.Button_Wczytaj_Z_Optimy.Location = New System.Drawing.Point(210, 32)
        Me.Button_Wczytaj_Z_Optimy.Name = "Button_Wczytaj_Z_Optimy"
        Me.Button_Wczytaj_Z_Optimy.Size = New System.Drawing.Size(192, 47)
        Me.Button_Wczytaj_Z_Optimy.TabIndex = 159
        Me.Button_Wczytaj_Z_Optimy.Text = "Wczytaj dostawy z Optimy"
        Me.Button_Wczytaj_Z_Optimy.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Wczytaj_Z_Optimy.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Wczytaj_Z_Optimy.UseVisualStyleBackColor = True
        Me.Button_Wczytaj_Z_Optimy.Visible = False
        '
        'Form31
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1325, 726)
        Me.Controls.Add(Me.Button_Wczytaj_Z_Optimy)
        Me.Controls.Add(Me.JK_CheckBox_Pomijaj_W_Optimie)
        Me.Controls.Add(Me.Button_Clear_Dzialania)
        Me.Controls.Add(Me.CheckBox_EditOnGrid)
        Me.Controls.Add(Me.Button_WykonajDzialania)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.Controls.Add(Me.Button_Wczytaj)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Button_Odswiez)
        Me.Controls.Add(Me.DGV_Towary)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button_Towary_FiltrujKasuj)
        Me.Controls.Add(Me.Button_Towary_Filtruj)
        Me.Controls.Add(Me.TextBox2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(1047, 574)
        Me.Name = "Form31"
        Me.Text = "JK_Aktualizacja_Cech"
        Me.Controls.SetChildIndex(Me.TextBox2, 0)
        Me.Controls.SetChildIndex(Me.Button_Towary_Filtruj, 0)
        Me.Controls.SetChildIndex(Me.Button_Towary_FiltrujKasuj, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.DGV_Towary, 0)
        Me.Controls.SetChildIndex(Me.Button_Odswiez, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Button_Wczytaj, 0)
        Me.Controls.SetChildIndex(Me.Button_Zapisz, 0)
        Me.Controls.SetChildIndex(Me.Button_WykonajDzialania, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_EditOnGrid, 0)
        Me.Controls.SetChildIndex(Me.Button_Clear_Dzialania, 0)
        Me.Controls.SetChildIndex(Me.JK_CheckBox_Pomijaj_W_Optimie, 0)
        Me.Controls.SetChildIndex(Me.Button_Wczytaj_Z_Optimy, 0)
        CType(Me.DGV_Towary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button_Zapisz As System.Windows.Forms.Button
    Friend WithEvents DGV_Towary As System.Windows.Forms.DataGridView
    Public WithEvents Button_Odswiez As System.Windows.Forms.Button
    Public WithEvents Button_Towary_FiltrujKasuj As System.Windows.Forms.Button
    Public WithEvents Button_Towary_Filtruj As System.Windows.Forms.Button
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Generuj_EAN As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Kopiuj_EAN_NrKatalogowy As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Kopiuj_EAN_KDostawcy As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Kopiuj_EAN_Kod As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CheckBox_EditOnGrid As System.Windows.Forms.CheckBox
    Public WithEvents Button_Wczytaj As System.Windows.Forms.Button
    Friend WithEvents Button_WykonajDzialania As System.Windows.Forms.Button
    Public WithEvents Button_Clear_Dzialania As System.Windows.Forms.Button
    Friend WithEvents JK_CheckBox_Pomijaj_W_Optimie As JK_Bibliotekax_4.JK_CheckBox
    Public WithEvents Button_Wczytaj_Z_Optimy As System.Windows.Forms.Button

End Class
