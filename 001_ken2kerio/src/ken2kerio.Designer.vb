Partial Class ken2kerio
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ken2kerio))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Button102 = New System.Windows.Forms.Button()
        Me.Button104 = New System.Windows.Forms.Button()
        Me.Label113 = New System.Windows.Forms.Label()
        Me.Label112 = New System.Windows.Forms.Label()
        Me.Label111 = New System.Windows.Forms.Label()
        Me.Button101 = New System.Windows.Forms.Button()
        Me.Button103 = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox204 = New System.Windows.Forms.GroupBox()
        Me.CheckBox241 = New System.Windows.Forms.CheckBox()
        Me.GroupBox203 = New System.Windows.Forms.GroupBox()
        Me.CheckBox235 = New System.Windows.Forms.CheckBox()
        Me.CheckBox234 = New System.Windows.Forms.CheckBox()
        Me.CheckBox233 = New System.Windows.Forms.CheckBox()
        Me.CheckBox231 = New System.Windows.Forms.CheckBox()
        Me.CheckBox232 = New System.Windows.Forms.CheckBox()
        Me.Button201 = New System.Windows.Forms.Button()
        Me.Button202 = New System.Windows.Forms.Button()
        Me.GroupBox202 = New System.Windows.Forms.GroupBox()
        Me.ComboBox221 = New System.Windows.Forms.ComboBox()
        Me.Label223 = New System.Windows.Forms.Label()
        Me.TextBox221 = New System.Windows.Forms.TextBox()
        Me.Label222 = New System.Windows.Forms.Label()
        Me.Label221 = New System.Windows.Forms.Label()
        Me.TextBox222 = New System.Windows.Forms.TextBox()
        Me.GroupBox201 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label212 = New System.Windows.Forms.Label()
        Me.Label211 = New System.Windows.Forms.Label()
        Me.TextBox214 = New System.Windows.Forms.TextBox()
        Me.TextBox213 = New System.Windows.Forms.TextBox()
        Me.TextBox212 = New System.Windows.Forms.TextBox()
        Me.TextBox211 = New System.Windows.Forms.TextBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.ComboBox301 = New System.Windows.Forms.ComboBox()
        Me.Button303 = New System.Windows.Forms.Button()
        Me.Button302 = New System.Windows.Forms.Button()
        Me.Button301 = New System.Windows.Forms.Button()
        Me.ComboBox302 = New System.Windows.Forms.ComboBox()
        Me.Label301 = New System.Windows.Forms.Label()
        Me.Button304 = New System.Windows.Forms.Button()
        Me.DataGridView301 = New System.Windows.Forms.DataGridView()
        Me.Nr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.User = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UserID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Inbox = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Out = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Drafts = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.UserDef = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Label401 = New System.Windows.Forms.Label()
        Me.Button403 = New System.Windows.Forms.Button()
        Me.Button402 = New System.Windows.Forms.Button()
        Me.Button401 = New System.Windows.Forms.Button()
        Me.Button404 = New System.Windows.Forms.Button()
        Me.DataGridView401 = New System.Windows.Forms.DataGridView()
        Me.Archive = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Import = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.Button501 = New System.Windows.Forms.Button()
        Me.Label503 = New System.Windows.Forms.Label()
        Me.Label502 = New System.Windows.Forms.Label()
        Me.ProgressBar501 = New System.Windows.Forms.ProgressBar()
        Me.Button502 = New System.Windows.Forms.Button()
        Me.RichTextBox501 = New System.Windows.Forms.RichTextBox()
        Me.Label501 = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.DataSet = New System.Data.DataSet()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox204.SuspendLayout()
        Me.GroupBox203.SuspendLayout()
        Me.GroupBox202.SuspendLayout()
        Me.GroupBox201.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.DataGridView301, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        CType(Me.DataGridView401, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.DataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Location = New System.Drawing.Point(10, 10)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(505, 295)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Button102)
        Me.TabPage1.Controls.Add(Me.Button104)
        Me.TabPage1.Controls.Add(Me.Label113)
        Me.TabPage1.Controls.Add(Me.Label112)
        Me.TabPage1.Controls.Add(Me.Label111)
        Me.TabPage1.Controls.Add(Me.Button101)
        Me.TabPage1.Controls.Add(Me.Button103)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(497, 269)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Willkommen"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Button102
        '
        Me.Button102.Location = New System.Drawing.Point(340, 235)
        Me.Button102.Name = "Button102"
        Me.Button102.Size = New System.Drawing.Size(70, 25)
        Me.Button102.TabIndex = 8
        Me.Button102.Text = "Lizenz"
        Me.Button102.UseVisualStyleBackColor = True
        '
        'Button104
        '
        Me.Button104.Location = New System.Drawing.Point(190, 235)
        Me.Button104.Name = "Button104"
        Me.Button104.Size = New System.Drawing.Size(70, 25)
        Me.Button104.TabIndex = 0
        Me.Button104.Text = "Konfigdatei"
        Me.Button104.UseVisualStyleBackColor = True
        '
        'Label113
        '
        Me.Label113.AutoSize = True
        Me.Label113.Location = New System.Drawing.Point(42, 101)
        Me.Label113.Name = "Label113"
        Me.Label113.Size = New System.Drawing.Size(33, 13)
        Me.Label113.TabIndex = 7
        Me.Label113.Text = "Label"
        '
        'Label112
        '
        Me.Label112.AutoSize = True
        Me.Label112.Location = New System.Drawing.Point(42, 77)
        Me.Label112.Name = "Label112"
        Me.Label112.Size = New System.Drawing.Size(33, 13)
        Me.Label112.TabIndex = 6
        Me.Label112.Text = "Label"
        '
        'Label111
        '
        Me.Label111.AutoSize = True
        Me.Label111.Location = New System.Drawing.Point(42, 54)
        Me.Label111.Name = "Label111"
        Me.Label111.Size = New System.Drawing.Size(54, 13)
        Me.Label111.TabIndex = 5
        Me.Label111.Text = "ken2kerio"
        '
        'Button101
        '
        Me.Button101.Location = New System.Drawing.Point(265, 235)
        Me.Button101.Name = "Button101"
        Me.Button101.Size = New System.Drawing.Size(70, 25)
        Me.Button101.TabIndex = 2
        Me.Button101.Text = "Anleitung"
        Me.Button101.UseVisualStyleBackColor = True
        '
        'Button103
        '
        Me.Button103.Location = New System.Drawing.Point(415, 235)
        Me.Button103.Name = "Button103"
        Me.Button103.Size = New System.Drawing.Size(70, 25)
        Me.Button103.TabIndex = 3
        Me.Button103.Text = "Weiter"
        Me.Button103.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox204)
        Me.TabPage2.Controls.Add(Me.GroupBox203)
        Me.TabPage2.Controls.Add(Me.Button201)
        Me.TabPage2.Controls.Add(Me.Button202)
        Me.TabPage2.Controls.Add(Me.GroupBox202)
        Me.TabPage2.Controls.Add(Me.GroupBox201)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(497, 269)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Einstellungen"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox204
        '
        Me.GroupBox204.Controls.Add(Me.CheckBox241)
        Me.GroupBox204.Location = New System.Drawing.Point(325, 174)
        Me.GroupBox204.Name = "GroupBox204"
        Me.GroupBox204.Size = New System.Drawing.Size(160, 48)
        Me.GroupBox204.TabIndex = 12
        Me.GroupBox204.TabStop = False
        Me.GroupBox204.Text = "Transfer in #Public"
        '
        'CheckBox241
        '
        Me.CheckBox241.AutoSize = True
        Me.CheckBox241.Location = New System.Drawing.Point(49, 20)
        Me.CheckBox241.Name = "CheckBox241"
        Me.CheckBox241.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CheckBox241.Size = New System.Drawing.Size(99, 17)
        Me.CheckBox241.TabIndex = 9
        Me.CheckBox241.Text = "Gelöschte User"
        Me.CheckBox241.UseVisualStyleBackColor = True
        '
        'GroupBox203
        '
        Me.GroupBox203.Controls.Add(Me.CheckBox235)
        Me.GroupBox203.Controls.Add(Me.CheckBox234)
        Me.GroupBox203.Controls.Add(Me.CheckBox233)
        Me.GroupBox203.Controls.Add(Me.CheckBox231)
        Me.GroupBox203.Controls.Add(Me.CheckBox232)
        Me.GroupBox203.Location = New System.Drawing.Point(325, 15)
        Me.GroupBox203.Name = "GroupBox203"
        Me.GroupBox203.Size = New System.Drawing.Size(160, 153)
        Me.GroupBox203.TabIndex = 12
        Me.GroupBox203.TabStop = False
        Me.GroupBox203.Text = "Einstellungen"
        '
        'CheckBox235
        '
        Me.CheckBox235.AutoSize = True
        Me.CheckBox235.Location = New System.Drawing.Point(14, 84)
        Me.CheckBox235.Name = "CheckBox235"
        Me.CheckBox235.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CheckBox235.Size = New System.Drawing.Size(134, 17)
        Me.CheckBox235.TabIndex = 13
        Me.CheckBox235.Text = "SMTP Sender anlegen"
        Me.CheckBox235.UseVisualStyleBackColor = True
        '
        'CheckBox234
        '
        Me.CheckBox234.AutoSize = True
        Me.CheckBox234.Location = New System.Drawing.Point(21, 68)
        Me.CheckBox234.Name = "CheckBox234"
        Me.CheckBox234.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CheckBox234.Size = New System.Drawing.Size(127, 17)
        Me.CheckBox234.TabIndex = 12
        Me.CheckBox234.Text = "SMTP Relay anlegen"
        Me.CheckBox234.UseVisualStyleBackColor = True
        '
        'CheckBox233
        '
        Me.CheckBox233.AutoSize = True
        Me.CheckBox233.Location = New System.Drawing.Point(18, 52)
        Me.CheckBox233.Name = "CheckBox233"
        Me.CheckBox233.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CheckBox233.Size = New System.Drawing.Size(130, 17)
        Me.CheckBox233.TabIndex = 9
        Me.CheckBox233.Text = "Domain/User anlegen"
        Me.CheckBox233.UseVisualStyleBackColor = True
        '
        'CheckBox231
        '
        Me.CheckBox231.AutoSize = True
        Me.CheckBox231.Location = New System.Drawing.Point(21, 20)
        Me.CheckBox231.Name = "CheckBox231"
        Me.CheckBox231.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CheckBox231.Size = New System.Drawing.Size(127, 17)
        Me.CheckBox231.TabIndex = 7
        Me.CheckBox231.Text = "Globaler Publicordner"
        Me.CheckBox231.UseVisualStyleBackColor = True
        '
        'CheckBox232
        '
        Me.CheckBox232.AutoSize = True
        Me.CheckBox232.Location = New System.Drawing.Point(47, 36)
        Me.CheckBox232.Name = "CheckBox232"
        Me.CheckBox232.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CheckBox232.Size = New System.Drawing.Size(101, 17)
        Me.CheckBox232.TabIndex = 8
        Me.CheckBox232.Text = "Leerer Mailstore"
        Me.CheckBox232.UseVisualStyleBackColor = True
        '
        'Button201
        '
        Me.Button201.Location = New System.Drawing.Point(340, 235)
        Me.Button201.Name = "Button201"
        Me.Button201.Size = New System.Drawing.Size(70, 25)
        Me.Button201.TabIndex = 10
        Me.Button201.Text = "Prüfen"
        Me.Button201.UseVisualStyleBackColor = True
        '
        'Button202
        '
        Me.Button202.Location = New System.Drawing.Point(415, 235)
        Me.Button202.Name = "Button202"
        Me.Button202.Size = New System.Drawing.Size(70, 25)
        Me.Button202.TabIndex = 11
        Me.Button202.Text = "Weiter"
        Me.Button202.UseVisualStyleBackColor = True
        '
        'GroupBox202
        '
        Me.GroupBox202.Controls.Add(Me.ComboBox221)
        Me.GroupBox202.Controls.Add(Me.Label223)
        Me.GroupBox202.Controls.Add(Me.TextBox221)
        Me.GroupBox202.Controls.Add(Me.Label222)
        Me.GroupBox202.Controls.Add(Me.Label221)
        Me.GroupBox202.Controls.Add(Me.TextBox222)
        Me.GroupBox202.Location = New System.Drawing.Point(10, 122)
        Me.GroupBox202.Name = "GroupBox202"
        Me.GroupBox202.Size = New System.Drawing.Size(310, 100)
        Me.GroupBox202.TabIndex = 1
        Me.GroupBox202.TabStop = False
        Me.GroupBox202.Text = "Ziel"
        '
        'ComboBox221
        '
        Me.ComboBox221.FormattingEnabled = True
        Me.ComboBox221.Location = New System.Drawing.Point(100, 70)
        Me.ComboBox221.Name = "ComboBox221"
        Me.ComboBox221.Size = New System.Drawing.Size(200, 21)
        Me.ComboBox221.TabIndex = 11
        '
        'Label223
        '
        Me.Label223.AutoSize = True
        Me.Label223.Location = New System.Drawing.Point(10, 75)
        Me.Label223.Name = "Label223"
        Me.Label223.Size = New System.Drawing.Size(69, 13)
        Me.Label223.TabIndex = 10
        Me.Label223.Text = "Domainname"
        '
        'TextBox221
        '
        Me.TextBox221.Location = New System.Drawing.Point(100, 20)
        Me.TextBox221.Name = "TextBox221"
        Me.TextBox221.ReadOnly = True
        Me.TextBox221.Size = New System.Drawing.Size(200, 20)
        Me.TextBox221.TabIndex = 4
        '
        'Label222
        '
        Me.Label222.AutoSize = True
        Me.Label222.Location = New System.Drawing.Point(10, 50)
        Me.Label222.Name = "Label222"
        Me.Label222.Size = New System.Drawing.Size(49, 13)
        Me.Label222.TabIndex = 8
        Me.Label222.Text = "Mailstore"
        '
        'Label221
        '
        Me.Label221.AutoSize = True
        Me.Label221.Location = New System.Drawing.Point(10, 25)
        Me.Label221.Name = "Label221"
        Me.Label221.Size = New System.Drawing.Size(69, 13)
        Me.Label221.TabIndex = 6
        Me.Label221.Text = "Konfiguration"
        '
        'TextBox222
        '
        Me.TextBox222.Location = New System.Drawing.Point(100, 45)
        Me.TextBox222.Name = "TextBox222"
        Me.TextBox222.Size = New System.Drawing.Size(200, 20)
        Me.TextBox222.TabIndex = 5
        '
        'GroupBox201
        '
        Me.GroupBox201.Controls.Add(Me.Label1)
        Me.GroupBox201.Controls.Add(Me.Label212)
        Me.GroupBox201.Controls.Add(Me.Label211)
        Me.GroupBox201.Controls.Add(Me.TextBox214)
        Me.GroupBox201.Controls.Add(Me.TextBox213)
        Me.GroupBox201.Controls.Add(Me.TextBox212)
        Me.GroupBox201.Controls.Add(Me.TextBox211)
        Me.GroupBox201.Location = New System.Drawing.Point(10, 15)
        Me.GroupBox201.Name = "GroupBox201"
        Me.GroupBox201.Size = New System.Drawing.Size(310, 101)
        Me.GroupBox201.TabIndex = 0
        Me.GroupBox201.TabStop = False
        Me.GroupBox201.Text = "Quelle"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 75)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Server / Version"
        '
        'Label212
        '
        Me.Label212.AutoSize = True
        Me.Label212.Location = New System.Drawing.Point(10, 50)
        Me.Label212.Name = "Label212"
        Me.Label212.Size = New System.Drawing.Size(80, 13)
        Me.Label212.TabIndex = 6
        Me.Label212.Text = "Ablage Mailroot"
        '
        'Label211
        '
        Me.Label211.AutoSize = True
        Me.Label211.Location = New System.Drawing.Point(10, 25)
        Me.Label211.Name = "Label211"
        Me.Label211.Size = New System.Drawing.Size(84, 13)
        Me.Label211.TabIndex = 4
        Me.Label211.Text = "Programmordner"
        '
        'TextBox214
        '
        Me.TextBox214.Location = New System.Drawing.Point(230, 70)
        Me.TextBox214.Name = "TextBox214"
        Me.TextBox214.ReadOnly = True
        Me.TextBox214.Size = New System.Drawing.Size(70, 20)
        Me.TextBox214.TabIndex = 0
        Me.TextBox214.TabStop = False
        '
        'TextBox213
        '
        Me.TextBox213.Location = New System.Drawing.Point(100, 70)
        Me.TextBox213.Name = "TextBox213"
        Me.TextBox213.ReadOnly = True
        Me.TextBox213.Size = New System.Drawing.Size(125, 20)
        Me.TextBox213.TabIndex = 0
        Me.TextBox213.TabStop = False
        '
        'TextBox212
        '
        Me.TextBox212.Location = New System.Drawing.Point(100, 45)
        Me.TextBox212.Name = "TextBox212"
        Me.TextBox212.Size = New System.Drawing.Size(200, 20)
        Me.TextBox212.TabIndex = 3
        '
        'TextBox211
        '
        Me.TextBox211.Location = New System.Drawing.Point(100, 20)
        Me.TextBox211.Name = "TextBox211"
        Me.TextBox211.Size = New System.Drawing.Size(200, 20)
        Me.TextBox211.TabIndex = 2
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.ComboBox301)
        Me.TabPage3.Controls.Add(Me.Button303)
        Me.TabPage3.Controls.Add(Me.Button302)
        Me.TabPage3.Controls.Add(Me.Button301)
        Me.TabPage3.Controls.Add(Me.ComboBox302)
        Me.TabPage3.Controls.Add(Me.Label301)
        Me.TabPage3.Controls.Add(Me.Button304)
        Me.TabPage3.Controls.Add(Me.DataGridView301)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(497, 269)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Benutzerauswahl"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'ComboBox301
        '
        Me.ComboBox301.FormattingEnabled = True
        Me.ComboBox301.Location = New System.Drawing.Point(10, 236)
        Me.ComboBox301.Name = "ComboBox301"
        Me.ComboBox301.Size = New System.Drawing.Size(67, 21)
        Me.ComboBox301.TabIndex = 13
        '
        'Button303
        '
        Me.Button303.Location = New System.Drawing.Point(340, 235)
        Me.Button303.Name = "Button303"
        Me.Button303.Size = New System.Drawing.Size(70, 25)
        Me.Button303.TabIndex = 5
        Me.Button303.Text = "Invert"
        Me.Button303.UseVisualStyleBackColor = True
        '
        'Button302
        '
        Me.Button302.Location = New System.Drawing.Point(265, 235)
        Me.Button302.Name = "Button302"
        Me.Button302.Size = New System.Drawing.Size(70, 25)
        Me.Button302.TabIndex = 4
        Me.Button302.Text = "Keiner"
        Me.Button302.UseVisualStyleBackColor = True
        '
        'Button301
        '
        Me.Button301.Location = New System.Drawing.Point(190, 235)
        Me.Button301.Name = "Button301"
        Me.Button301.Size = New System.Drawing.Size(70, 25)
        Me.Button301.TabIndex = 3
        Me.Button301.Text = "Alle"
        Me.Button301.UseVisualStyleBackColor = True
        '
        'ComboBox302
        '
        Me.ComboBox302.FormattingEnabled = True
        Me.ComboBox302.Location = New System.Drawing.Point(83, 236)
        Me.ComboBox302.Name = "ComboBox302"
        Me.ComboBox302.Size = New System.Drawing.Size(101, 21)
        Me.ComboBox302.TabIndex = 2
        '
        'Label301
        '
        Me.Label301.AutoSize = True
        Me.Label301.Location = New System.Drawing.Point(10, 5)
        Me.Label301.Name = "Label301"
        Me.Label301.Size = New System.Drawing.Size(238, 13)
        Me.Label301.TabIndex = 12
        Me.Label301.Text = "Markieren Sie hier die zu übernehmenden Ordner"
        '
        'Button304
        '
        Me.Button304.Location = New System.Drawing.Point(415, 235)
        Me.Button304.Name = "Button304"
        Me.Button304.Size = New System.Drawing.Size(70, 25)
        Me.Button304.TabIndex = 6
        Me.Button304.Text = "Weiter"
        Me.Button304.UseVisualStyleBackColor = True
        '
        'DataGridView301
        '
        Me.DataGridView301.AllowUserToAddRows = False
        Me.DataGridView301.AllowUserToDeleteRows = False
        Me.DataGridView301.AllowUserToResizeColumns = False
        Me.DataGridView301.AllowUserToResizeRows = False
        Me.DataGridView301.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView301.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Nr, Me.User, Me.UserID, Me.Inbox, Me.Out, Me.Drafts, Me.UserDef})
        Me.DataGridView301.Location = New System.Drawing.Point(10, 25)
        Me.DataGridView301.Name = "DataGridView301"
        Me.DataGridView301.RowHeadersVisible = False
        Me.DataGridView301.Size = New System.Drawing.Size(475, 205)
        Me.DataGridView301.TabIndex = 0
        Me.DataGridView301.TabStop = False
        '
        'Nr
        '
        Me.Nr.Frozen = True
        Me.Nr.HeaderText = "Nr"
        Me.Nr.Name = "Nr"
        Me.Nr.ReadOnly = True
        Me.Nr.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Nr.Width = 30
        '
        'User
        '
        Me.User.Frozen = True
        Me.User.HeaderText = "User"
        Me.User.Name = "User"
        Me.User.ReadOnly = True
        Me.User.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.User.Width = 150
        '
        'UserID
        '
        Me.UserID.Frozen = True
        Me.UserID.HeaderText = "ID"
        Me.UserID.Name = "UserID"
        Me.UserID.ReadOnly = True
        Me.UserID.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.UserID.Width = 120
        '
        'Inbox
        '
        Me.Inbox.HeaderText = "Ein"
        Me.Inbox.Name = "Inbox"
        Me.Inbox.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Inbox.Width = 30
        '
        'Out
        '
        Me.Out.HeaderText = "Aus"
        Me.Out.Name = "Out"
        Me.Out.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Out.Width = 30
        '
        'Drafts
        '
        Me.Drafts.HeaderText = "Ent"
        Me.Drafts.Name = "Drafts"
        Me.Drafts.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Drafts.Width = 30
        '
        'UserDef
        '
        Me.UserDef.HeaderText = "Eig"
        Me.UserDef.Name = "UserDef"
        Me.UserDef.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.UserDef.Width = 30
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Label401)
        Me.TabPage4.Controls.Add(Me.Button403)
        Me.TabPage4.Controls.Add(Me.Button402)
        Me.TabPage4.Controls.Add(Me.Button401)
        Me.TabPage4.Controls.Add(Me.Button404)
        Me.TabPage4.Controls.Add(Me.DataGridView401)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(497, 269)
        Me.TabPage4.TabIndex = 5
        Me.TabPage4.Text = "Ordnerauswahl"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Label401
        '
        Me.Label401.AutoSize = True
        Me.Label401.Location = New System.Drawing.Point(7, 241)
        Me.Label401.Name = "Label401"
        Me.Label401.Size = New System.Drawing.Size(160, 13)
        Me.Label401.TabIndex = 6
        Me.Label401.Text = "Ziel: Öffentliche Ordner (#public)"
        '
        'Button403
        '
        Me.Button403.Location = New System.Drawing.Point(340, 235)
        Me.Button403.Name = "Button403"
        Me.Button403.Size = New System.Drawing.Size(70, 25)
        Me.Button403.TabIndex = 4
        Me.Button403.Text = "Invert"
        Me.Button403.UseVisualStyleBackColor = True
        '
        'Button402
        '
        Me.Button402.Location = New System.Drawing.Point(265, 235)
        Me.Button402.Name = "Button402"
        Me.Button402.Size = New System.Drawing.Size(70, 25)
        Me.Button402.TabIndex = 3
        Me.Button402.Text = "Keiner"
        Me.Button402.UseVisualStyleBackColor = True
        '
        'Button401
        '
        Me.Button401.Location = New System.Drawing.Point(190, 235)
        Me.Button401.Name = "Button401"
        Me.Button401.Size = New System.Drawing.Size(70, 25)
        Me.Button401.TabIndex = 2
        Me.Button401.Text = "Alle"
        Me.Button401.UseVisualStyleBackColor = True
        '
        'Button404
        '
        Me.Button404.Location = New System.Drawing.Point(415, 235)
        Me.Button404.Name = "Button404"
        Me.Button404.Size = New System.Drawing.Size(70, 25)
        Me.Button404.TabIndex = 5
        Me.Button404.Text = "Weiter"
        Me.Button404.UseVisualStyleBackColor = True
        '
        'DataGridView401
        '
        Me.DataGridView401.AllowUserToAddRows = False
        Me.DataGridView401.AllowUserToDeleteRows = False
        Me.DataGridView401.AllowUserToResizeColumns = False
        Me.DataGridView401.AllowUserToResizeRows = False
        Me.DataGridView401.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView401.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Archive, Me.Import})
        Me.DataGridView401.Location = New System.Drawing.Point(10, 25)
        Me.DataGridView401.Name = "DataGridView401"
        Me.DataGridView401.RowHeadersVisible = False
        Me.DataGridView401.Size = New System.Drawing.Size(475, 205)
        Me.DataGridView401.TabIndex = 0
        Me.DataGridView401.TabStop = False
        '
        'Archive
        '
        Me.Archive.HeaderText = "Archive"
        Me.Archive.Name = "Archive"
        Me.Archive.ReadOnly = True
        Me.Archive.Width = 400
        '
        'Import
        '
        Me.Import.HeaderText = "Import"
        Me.Import.Name = "Import"
        Me.Import.Width = 50
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.Button501)
        Me.TabPage5.Controls.Add(Me.Label503)
        Me.TabPage5.Controls.Add(Me.Label502)
        Me.TabPage5.Controls.Add(Me.ProgressBar501)
        Me.TabPage5.Controls.Add(Me.Button502)
        Me.TabPage5.Controls.Add(Me.RichTextBox501)
        Me.TabPage5.Controls.Add(Me.Label501)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(497, 269)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Migration"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'Button501
        '
        Me.Button501.Location = New System.Drawing.Point(340, 235)
        Me.Button501.Name = "Button501"
        Me.Button501.Size = New System.Drawing.Size(70, 25)
        Me.Button501.TabIndex = 17
        Me.Button501.Text = "LogFile"
        Me.Button501.UseVisualStyleBackColor = True
        '
        'Label503
        '
        Me.Label503.AutoSize = True
        Me.Label503.Location = New System.Drawing.Point(210, 240)
        Me.Label503.Name = "Label503"
        Me.Label503.Size = New System.Drawing.Size(15, 13)
        Me.Label503.TabIndex = 16
        Me.Label503.Text = "%"
        '
        'Label502
        '
        Me.Label502.AutoSize = True
        Me.Label502.Location = New System.Drawing.Point(10, 240)
        Me.Label502.Name = "Label502"
        Me.Label502.Size = New System.Drawing.Size(53, 13)
        Me.Label502.TabIndex = 15
        Me.Label502.Text = "Fortschritt"
        '
        'ProgressBar501
        '
        Me.ProgressBar501.Location = New System.Drawing.Point(75, 237)
        Me.ProgressBar501.Name = "ProgressBar501"
        Me.ProgressBar501.Size = New System.Drawing.Size(129, 19)
        Me.ProgressBar501.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar501.TabIndex = 14
        '
        'Button502
        '
        Me.Button502.Location = New System.Drawing.Point(415, 235)
        Me.Button502.Name = "Button502"
        Me.Button502.Size = New System.Drawing.Size(70, 25)
        Me.Button502.TabIndex = 2
        Me.Button502.Text = "Schließen"
        Me.Button502.UseVisualStyleBackColor = True
        '
        'RichTextBox501
        '
        Me.RichTextBox501.Location = New System.Drawing.Point(10, 25)
        Me.RichTextBox501.Name = "RichTextBox501"
        Me.RichTextBox501.Size = New System.Drawing.Size(475, 205)
        Me.RichTextBox501.TabIndex = 0
        Me.RichTextBox501.TabStop = False
        Me.RichTextBox501.Text = ""
        '
        'Label501
        '
        Me.Label501.AutoSize = True
        Me.Label501.Location = New System.Drawing.Point(10, 5)
        Me.Label501.Name = "Label501"
        Me.Label501.Size = New System.Drawing.Size(89, 13)
        Me.Label501.TabIndex = 6
        Me.Label501.Text = "Datenübernahme"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 309)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(524, 22)
        Me.StatusStrip1.TabIndex = 12
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(121, 17)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(121, 17)
        Me.ToolStripStatusLabel2.Text = "ToolStripStatusLabel2"
        '
        'DataSet
        '
        Me.DataSet.DataSetName = "NewDataSet"
        '
        'ken2kerio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(524, 331)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "ken2kerio"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox204.ResumeLayout(False)
        Me.GroupBox204.PerformLayout()
        Me.GroupBox203.ResumeLayout(False)
        Me.GroupBox203.PerformLayout()
        Me.GroupBox202.ResumeLayout(False)
        Me.GroupBox202.PerformLayout()
        Me.GroupBox201.ResumeLayout(False)
        Me.GroupBox201.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        CType(Me.DataGridView301, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        CType(Me.DataGridView401, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.DataSet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
