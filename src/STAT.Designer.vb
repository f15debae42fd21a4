<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class STAT
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Menu_Strip = New System.Windows.Forms.MenuStrip()
        Me.Menu_ZaposInter = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Calc = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_App = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Edit = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_EditDoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Rename = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Del = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Paket = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Razdel_APP = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Razdel_Ren = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Reorg = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Razdel_Del = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOtch = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Otch = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_OtchPer = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Form = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_FormCod = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_FormData = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_FormAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Mail = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Классификатор = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Классификатор_Редактировать = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Классификатор_ПрошлыеГоды = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_ФормированиеСумматоров = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Serv = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_MMYYYY = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗагрузкаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Load_TXT = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Load_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Load_allTXT = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Load_XLS = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_СгруппироватьПоПодразделениям = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИмпортэкспортБазыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Import = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Imp_All_Period = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Export = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Exp_Period = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Summ = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_ChangeCod = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Format = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_LOG_PERIOD = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Архивировать = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Сравнение = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Удаление = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_УдалениеПодр0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Уд_Подр = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Update = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_VV = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПоОднойГрафеДляВсехПодразделенийToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_ВВОД_ДАННЫХ = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.Text_MM = New System.Windows.Forms.TextBox()
        Me.Text_YYYY = New System.Windows.Forms.TextBox()
        Me.Combo_Box = New System.Windows.Forms.ComboBox()
        Me.Button_Load = New System.Windows.Forms.Button()
        Me.Tree_View = New System.Windows.Forms.TreeView()
        Me.Progress_Bar = New System.Windows.Forms.ProgressBar()
        Me.Lbl = New System.Windows.Forms.Label()
        Me.Menu_Strip.SuspendLayout()
        Me.SuspendLayout()
        '
        'Menu_Strip
        '
        Me.Menu_Strip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_ZaposInter, Me.ToolStripMenuItem1, Me.ToolStripMenuItem2, Me.MenuOtch, Me.Menu_Form, Me.Menu_Mail, Me.Menu_Классификатор, Me.Menu_Serv, Me.Menu_VV, Me.Menu_Exit})
        Me.Menu_Strip.Location = New System.Drawing.Point(0, 0)
        Me.Menu_Strip.Name = "Menu_Strip"
        Me.Menu_Strip.Padding = New System.Windows.Forms.Padding(8, 3, 0, 3)
        Me.Menu_Strip.Size = New System.Drawing.Size(1449, 30)
        Me.Menu_Strip.TabIndex = 0
        Me.Menu_Strip.Text = "Menu_Strip"
        '
        'Menu_ZaposInter
        '
        Me.Menu_ZaposInter.Name = "Menu_ZaposInter"
        Me.Menu_ZaposInter.Size = New System.Drawing.Size(184, 24)
        Me.Menu_ZaposInter.Text = "Интерактивный запрос"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Calc, Me.Menu_App, Me.Menu_Edit, Me.Menu_EditDoc, Me.Menu_Rename, Me.ToolStripSeparator1, Me.Menu_Del, Me.ToolStripSeparator2, Me.Menu_Paket})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(175, 24)
        Me.ToolStripMenuItem1.Text = "Регламентный запрос"
        '
        'Menu_Calc
        '
        Me.Menu_Calc.Name = "Menu_Calc"
        Me.Menu_Calc.Size = New System.Drawing.Size(397, 24)
        Me.Menu_Calc.Text = "Выполнить"
        '
        'Menu_App
        '
        Me.Menu_App.Name = "Menu_App"
        Me.Menu_App.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.Menu_App.Size = New System.Drawing.Size(397, 24)
        Me.Menu_App.Text = "Добавить"
        '
        'Menu_Edit
        '
        Me.Menu_Edit.Name = "Menu_Edit"
        Me.Menu_Edit.ShortcutKeys = System.Windows.Forms.Keys.F4
        Me.Menu_Edit.Size = New System.Drawing.Size(397, 24)
        Me.Menu_Edit.Text = "Редактировать"
        '
        'Menu_EditDoc
        '
        Me.Menu_EditDoc.Name = "Menu_EditDoc"
        Me.Menu_EditDoc.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.Menu_EditDoc.Size = New System.Drawing.Size(397, 24)
        Me.Menu_EditDoc.Text = "Редактировать образ документа"
        '
        'Menu_Rename
        '
        Me.Menu_Rename.Name = "Menu_Rename"
        Me.Menu_Rename.ShortcutKeys = System.Windows.Forms.Keys.F2
        Me.Menu_Rename.Size = New System.Drawing.Size(397, 24)
        Me.Menu_Rename.Text = "Переименовать"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(394, 6)
        '
        'Menu_Del
        '
        Me.Menu_Del.Name = "Menu_Del"
        Me.Menu_Del.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.Menu_Del.Size = New System.Drawing.Size(397, 24)
        Me.Menu_Del.Text = "Удалить"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(394, 6)
        '
        'Menu_Paket
        '
        Me.Menu_Paket.Name = "Menu_Paket"
        Me.Menu_Paket.Size = New System.Drawing.Size(397, 24)
        Me.Menu_Paket.Text = "Сформировать задание для пакетной выдачи"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Razdel_APP, Me.Menu_Razdel_Ren, Me.Menu_Reorg, Me.Menu_Copy, Me.ToolStripSeparator3, Me.Menu_Razdel_Del})
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(68, 24)
        Me.ToolStripMenuItem2.Text = "Раздел"
        '
        'Menu_Razdel_APP
        '
        Me.Menu_Razdel_APP.Name = "Menu_Razdel_APP"
        Me.Menu_Razdel_APP.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.Menu_Razdel_APP.Size = New System.Drawing.Size(306, 24)
        Me.Menu_Razdel_APP.Text = "Добавить"
        '
        'Menu_Razdel_Ren
        '
        Me.Menu_Razdel_Ren.Name = "Menu_Razdel_Ren"
        Me.Menu_Razdel_Ren.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F2), System.Windows.Forms.Keys)
        Me.Menu_Razdel_Ren.Size = New System.Drawing.Size(306, 24)
        Me.Menu_Razdel_Ren.Text = "Переименовать"
        '
        'Menu_Reorg
        '
        Me.Menu_Reorg.Name = "Menu_Reorg"
        Me.Menu_Reorg.Size = New System.Drawing.Size(306, 24)
        Me.Menu_Reorg.Text = "Реорганизация списка запросов"
        '
        'Menu_Copy
        '
        Me.Menu_Copy.Name = "Menu_Copy"
        Me.Menu_Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.Menu_Copy.Size = New System.Drawing.Size(306, 24)
        Me.Menu_Copy.Text = "Копирование (перенос)"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(303, 6)
        '
        'Menu_Razdel_Del
        '
        Me.Menu_Razdel_Del.Name = "Menu_Razdel_Del"
        Me.Menu_Razdel_Del.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.Menu_Razdel_Del.Size = New System.Drawing.Size(306, 24)
        Me.Menu_Razdel_Del.Text = "Удалить"
        '
        'MenuOtch
        '
        Me.MenuOtch.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Otch, Me.Menu_OtchPer})
        Me.MenuOtch.Name = "MenuOtch"
        Me.MenuOtch.Size = New System.Drawing.Size(71, 24)
        Me.MenuOtch.Text = "Отчеты"
        '
        'Menu_Otch
        '
        Me.Menu_Otch.Name = "Menu_Otch"
        Me.Menu_Otch.Size = New System.Drawing.Size(423, 24)
        Me.Menu_Otch.Text = "Все"
        '
        'Menu_OtchPer
        '
        Me.Menu_OtchPer.Name = "Menu_OtchPer"
        Me.Menu_OtchPer.Size = New System.Drawing.Size(423, 24)
        Me.Menu_OtchPer.Text = "Сводные за отчетный период и выгрузка отчетов"
        '
        'Menu_Form
        '
        Me.Menu_Form.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_FormCod, Me.Menu_FormData, Me.ToolStripSeparator4, Me.Menu_FormAdd})
        Me.Menu_Form.Name = "Menu_Form"
        Me.Menu_Form.Size = New System.Drawing.Size(72, 24)
        Me.Menu_Form.Text = "Формы"
        '
        'Menu_FormCod
        '
        Me.Menu_FormCod.Name = "Menu_FormCod"
        Me.Menu_FormCod.Size = New System.Drawing.Size(283, 24)
        Me.Menu_FormCod.Text = "Упорядочить по коду формы"
        '
        'Menu_FormData
        '
        Me.Menu_FormData.Name = "Menu_FormData"
        Me.Menu_FormData.Size = New System.Drawing.Size(283, 24)
        Me.Menu_FormData.Text = "По дате начала эксплуатации"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(280, 6)
        '
        'Menu_FormAdd
        '
        Me.Menu_FormAdd.Name = "Menu_FormAdd"
        Me.Menu_FormAdd.Size = New System.Drawing.Size(283, 24)
        Me.Menu_FormAdd.Text = "Добавить новую форму"
        '
        'Menu_Mail
        '
        Me.Menu_Mail.Enabled = False
        Me.Menu_Mail.Name = "Menu_Mail"
        Me.Menu_Mail.Size = New System.Drawing.Size(63, 24)
        Me.Menu_Mail.Text = "Почта"
        '
        'Menu_Классификатор
        '
        Me.Menu_Классификатор.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Классификатор_Редактировать, Me.Menu_Классификатор_ПрошлыеГоды, Me.menu_ФормированиеСумматоров})
        Me.Menu_Классификатор.Name = "Menu_Классификатор"
        Me.Menu_Классификатор.Size = New System.Drawing.Size(127, 24)
        Me.Menu_Классификатор.Text = "Классификатор"
        '
        'Menu_Классификатор_Редактировать
        '
        Me.Menu_Классификатор_Редактировать.Name = "Menu_Классификатор_Редактировать"
        Me.Menu_Классификатор_Редактировать.Size = New System.Drawing.Size(276, 24)
        Me.Menu_Классификатор_Редактировать.Text = "Редактировать"
        '
        'Menu_Классификатор_ПрошлыеГоды
        '
        Me.Menu_Классификатор_ПрошлыеГоды.Name = "Menu_Классификатор_ПрошлыеГоды"
        Me.Menu_Классификатор_ПрошлыеГоды.Size = New System.Drawing.Size(276, 24)
        Me.Menu_Классификатор_ПрошлыеГоды.Text = "Прошлые годы"
        '
        'menu_ФормированиеСумматоров
        '
        Me.menu_ФормированиеСумматоров.Name = "menu_ФормированиеСумматоров"
        Me.menu_ФормированиеСумматоров.Size = New System.Drawing.Size(276, 24)
        Me.menu_ФормированиеСумматоров.Text = "Формирование сумматоров"
        '
        'Menu_Serv
        '
        Me.Menu_Serv.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_MMYYYY, Me.ЗагрузкаToolStripMenuItem, Me.ИмпортэкспортБазыToolStripMenuItem, Me.Menu_Summ, Me.Menu_ChangeCod, Me.Menu_Format, Me.Menu_LOG_PERIOD, Me.ToolStripMenuItem3, Me.ToolStripSeparator5, Me.Menu_Удаление, Me.ToolStripSeparator6, Me.Menu_Update})
        Me.Menu_Serv.Name = "Menu_Serv"
        Me.Menu_Serv.Size = New System.Drawing.Size(71, 24)
        Me.Menu_Serv.Text = "Сервис"
        '
        'Menu_MMYYYY
        '
        Me.Menu_MMYYYY.Name = "Menu_MMYYYY"
        Me.Menu_MMYYYY.Size = New System.Drawing.Size(538, 24)
        Me.Menu_MMYYYY.Text = "Отчетный период"
        '
        'ЗагрузкаToolStripMenuItem
        '
        Me.ЗагрузкаToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Load_TXT, Me.Menu_Load_XLS})
        Me.ЗагрузкаToolStripMenuItem.Name = "ЗагрузкаToolStripMenuItem"
        Me.ЗагрузкаToolStripMenuItem.Size = New System.Drawing.Size(538, 24)
        Me.ЗагрузкаToolStripMenuItem.Text = "Загрузка"
        '
        'Menu_Load_TXT
        '
        Me.Menu_Load_TXT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Load_1, Me.Menu_Load_allTXT})
        Me.Menu_Load_TXT.Name = "Menu_Load_TXT"
        Me.Menu_Load_TXT.Size = New System.Drawing.Size(271, 24)
        Me.Menu_Load_TXT.Text = "ТХТ"
        '
        'Menu_Load_1
        '
        Me.Menu_Load_1.Name = "Menu_Load_1"
        Me.Menu_Load_1.Size = New System.Drawing.Size(299, 24)
        Me.Menu_Load_1.Text = "Один отчет"
        '
        'Menu_Load_allTXT
        '
        Me.Menu_Load_allTXT.Name = "Menu_Load_allTXT"
        Me.Menu_Load_allTXT.Size = New System.Drawing.Size(299, 24)
        Me.Menu_Load_allTXT.Text = "Все отчеты за отчетный период"
        '
        'Menu_Load_XLS
        '
        Me.Menu_Load_XLS.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_СгруппироватьПоПодразделениям})
        Me.Menu_Load_XLS.Name = "Menu_Load_XLS"
        Me.Menu_Load_XLS.Size = New System.Drawing.Size(271, 24)
        Me.Menu_Load_XLS.Text = "Загрузка EXCEL-документов"
        '
        'Menu_СгруппироватьПоПодразделениям
        '
        Me.Menu_СгруппироватьПоПодразделениям.Name = "Menu_СгруппироватьПоПодразделениям"
        Me.Menu_СгруппироватьПоПодразделениям.Size = New System.Drawing.Size(329, 24)
        Me.Menu_СгруппироватьПоПодразделениям.Text = "Сгруппировать по подразделениям"
        '
        'ИмпортэкспортБазыToolStripMenuItem
        '
        Me.ИмпортэкспортБазыToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Import, Me.Menu_Imp_All_Period, Me.Menu_Export, Me.Menu_Exp_Period})
        Me.ИмпортэкспортБазыToolStripMenuItem.Name = "ИмпортэкспортБазыToolStripMenuItem"
        Me.ИмпортэкспортБазыToolStripMenuItem.Size = New System.Drawing.Size(538, 24)
        Me.ИмпортэкспортБазыToolStripMenuItem.Text = "Импорт (экспорт)"
        '
        'Menu_Import
        '
        Me.Menu_Import.Name = "Menu_Import"
        Me.Menu_Import.Size = New System.Drawing.Size(522, 24)
        Me.Menu_Import.Text = "Импорт из ТХТ-файла"
        '
        'Menu_Imp_All_Period
        '
        Me.Menu_Imp_All_Period.Name = "Menu_Imp_All_Period"
        Me.Menu_Imp_All_Period.Size = New System.Drawing.Size(522, 24)
        Me.Menu_Imp_All_Period.Text = "Загрузка данных из текстового файла за все отчетные периоды"
        '
        'Menu_Export
        '
        Me.Menu_Export.Name = "Menu_Export"
        Me.Menu_Export.Size = New System.Drawing.Size(522, 24)
        Me.Menu_Export.Text = "Экспорт данных"
        '
        'Menu_Exp_Period
        '
        Me.Menu_Exp_Period.Name = "Menu_Exp_Period"
        Me.Menu_Exp_Period.Size = New System.Drawing.Size(522, 24)
        Me.Menu_Exp_Period.Text = "Экспорт данных за отчетный период"
        '
        'Menu_Summ
        '
        Me.Menu_Summ.Name = "Menu_Summ"
        Me.Menu_Summ.Size = New System.Drawing.Size(538, 24)
        Me.Menu_Summ.Text = "Суммирование данных отчетного периода"
        '
        'Menu_ChangeCod
        '
        Me.Menu_ChangeCod.Enabled = False
        Me.Menu_ChangeCod.Name = "Menu_ChangeCod"
        Me.Menu_ChangeCod.Size = New System.Drawing.Size(538, 24)
        Me.Menu_ChangeCod.Text = "Замена кодов"
        '
        'Menu_Format
        '
        Me.Menu_Format.Name = "Menu_Format"
        Me.Menu_Format.Size = New System.Drawing.Size(538, 24)
        Me.Menu_Format.Text = "Форматный контроль"
        '
        'Menu_LOG_PERIOD
        '
        Me.Menu_LOG_PERIOD.Name = "Menu_LOG_PERIOD"
        Me.Menu_LOG_PERIOD.Size = New System.Drawing.Size(538, 24)
        Me.Menu_LOG_PERIOD.Text = "Проверка логики импортированных отчетов за отчетный период"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Архивировать, Me.Menu_Сравнение})
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(538, 24)
        Me.ToolStripMenuItem3.Text = "Архивация данных за отчетный период"
        '
        'Menu_Архивировать
        '
        Me.Menu_Архивировать.Name = "Menu_Архивировать"
        Me.Menu_Архивировать.Size = New System.Drawing.Size(231, 24)
        Me.Menu_Архивировать.Text = "Архивировать"
        '
        'Menu_Сравнение
        '
        Me.Menu_Сравнение.Name = "Menu_Сравнение"
        Me.Menu_Сравнение.Size = New System.Drawing.Size(231, 24)
        Me.Menu_Сравнение.Text = "Сравнение с архивом"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(535, 6)
        '
        'Menu_Удаление
        '
        Me.Menu_Удаление.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_УдалениеПодр0, Me.Menu_Уд_Подр})
        Me.Menu_Удаление.Name = "Menu_Удаление"
        Me.Menu_Удаление.Size = New System.Drawing.Size(538, 24)
        Me.Menu_Удаление.Text = "Удаление"
        '
        'Menu_УдалениеПодр0
        '
        Me.Menu_УдалениеПодр0.Name = "Menu_УдалениеПодр0"
        Me.Menu_УдалениеПодр0.Size = New System.Drawing.Size(433, 24)
        Me.Menu_УдалениеПодр0.Text = "Удаление подразделений с нулевыми отчетами"
        '
        'Menu_Уд_Подр
        '
        Me.Menu_Уд_Подр.Name = "Menu_Уд_Подр"
        Me.Menu_Уд_Подр.Size = New System.Drawing.Size(433, 24)
        Me.Menu_Уд_Подр.Text = "Удаление подразделения (для отчетного периода)"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(535, 6)
        '
        'Menu_Update
        '
        Me.Menu_Update.Name = "Menu_Update"
        Me.Menu_Update.Size = New System.Drawing.Size(538, 24)
        Me.Menu_Update.Text = "Обновление настроек"
        '
        'Menu_VV
        '
        Me.Menu_VV.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ПоОднойГрафеДляВсехПодразделенийToolStripMenuItem, Me.menu_ВВОД_ДАННЫХ})
        Me.Menu_VV.Name = "Menu_VV"
        Me.Menu_VV.Size = New System.Drawing.Size(60, 24)
        Me.Menu_VV.Text = "ВВОД"
        '
        'ПоОднойГрафеДляВсехПодразделенийToolStripMenuItem
        '
        Me.ПоОднойГрафеДляВсехПодразделенийToolStripMenuItem.Name = "ПоОднойГрафеДляВсехПодразделенийToolStripMenuItem"
        Me.ПоОднойГрафеДляВсехПодразделенийToolStripMenuItem.Size = New System.Drawing.Size(364, 24)
        Me.ПоОднойГрафеДляВсехПодразделенийToolStripMenuItem.Text = "по одной графе для всех подразделений"
        '
        'menu_ВВОД_ДАННЫХ
        '
        Me.menu_ВВОД_ДАННЫХ.Name = "menu_ВВОД_ДАННЫХ"
        Me.menu_ВВОД_ДАННЫХ.Size = New System.Drawing.Size(364, 24)
        Me.menu_ВВОД_ДАННЫХ.Text = "ВВОД ДАННЫХ"
        '
        'Menu_Exit
        '
        Me.Menu_Exit.Name = "Menu_Exit"
        Me.Menu_Exit.Size = New System.Drawing.Size(65, 24)
        Me.Menu_Exit.Text = "Выход"
        '
        'Text_MM
        '
        Me.Text_MM.Location = New System.Drawing.Point(16, 33)
        Me.Text_MM.Margin = New System.Windows.Forms.Padding(4)
        Me.Text_MM.Name = "Text_MM"
        Me.Text_MM.Size = New System.Drawing.Size(32, 22)
        Me.Text_MM.TabIndex = 1
        '
        'Text_YYYY
        '
        Me.Text_YYYY.Location = New System.Drawing.Point(57, 33)
        Me.Text_YYYY.Margin = New System.Windows.Forms.Padding(4)
        Me.Text_YYYY.Name = "Text_YYYY"
        Me.Text_YYYY.Size = New System.Drawing.Size(56, 22)
        Me.Text_YYYY.TabIndex = 2
        '
        'Combo_Box
        '
        Me.Combo_Box.DropDownHeight = 555
        Me.Combo_Box.FormattingEnabled = True
        Me.Combo_Box.IntegralHeight = False
        Me.Combo_Box.Location = New System.Drawing.Point(269, 35)
        Me.Combo_Box.Margin = New System.Windows.Forms.Padding(4)
        Me.Combo_Box.Name = "Combo_Box"
        Me.Combo_Box.Size = New System.Drawing.Size(645, 24)
        Me.Combo_Box.TabIndex = 3
        Me.Combo_Box.Visible = False
        '
        'Button_Load
        '
        Me.Button_Load.Location = New System.Drawing.Point(123, 33)
        Me.Button_Load.Margin = New System.Windows.Forms.Padding(4)
        Me.Button_Load.Name = "Button_Load"
        Me.Button_Load.Size = New System.Drawing.Size(139, 28)
        Me.Button_Load.TabIndex = 5
        Me.Button_Load.Text = "Загрузить"
        Me.Button_Load.UseVisualStyleBackColor = True
        Me.Button_Load.Visible = False
        '
        'Tree_View
        '
        Me.Tree_View.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.Tree_View.Location = New System.Drawing.Point(0, 76)
        Me.Tree_View.Margin = New System.Windows.Forms.Padding(4)
        Me.Tree_View.Name = "Tree_View"
        Me.Tree_View.Size = New System.Drawing.Size(1541, 551)
        Me.Tree_View.TabIndex = 6
        '
        'Progress_Bar
        '
        Me.Progress_Bar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Progress_Bar.Location = New System.Drawing.Point(0, 65)
        Me.Progress_Bar.Margin = New System.Windows.Forms.Padding(4)
        Me.Progress_Bar.Name = "Progress_Bar"
        Me.Progress_Bar.Size = New System.Drawing.Size(1543, 12)
        Me.Progress_Bar.TabIndex = 7
        '
        'Lbl
        '
        Me.Lbl.AutoSize = True
        Me.Lbl.Location = New System.Drawing.Point(924, 42)
        Me.Lbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Lbl.Name = "Lbl"
        Me.Lbl.Size = New System.Drawing.Size(13, 17)
        Me.Lbl.TabIndex = 8
        Me.Lbl.Text = "-"
        '
        'STAT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1449, 629)
        Me.Controls.Add(Me.Lbl)
        Me.Controls.Add(Me.Progress_Bar)
        Me.Controls.Add(Me.Tree_View)
        Me.Controls.Add(Me.Button_Load)
        Me.Controls.Add(Me.Combo_Box)
        Me.Controls.Add(Me.Text_YYYY)
        Me.Controls.Add(Me.Text_MM)
        Me.Controls.Add(Me.Menu_Strip)
        Me.MainMenuStrip = Me.Menu_Strip
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "STAT"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "АРМ Статистика. Версия 2015 - А.Calnonia т. 8(000) 000-0000"
        Me.Menu_Strip.ResumeLayout(False)
        Me.Menu_Strip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Menu_Strip As System.Windows.Forms.MenuStrip
    Friend WithEvents Menu_ZaposInter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Text_MM As System.Windows.Forms.TextBox
    Friend WithEvents Text_YYYY As System.Windows.Forms.TextBox
    Friend WithEvents Combo_Box As System.Windows.Forms.ComboBox
    Friend WithEvents Button_Load As System.Windows.Forms.Button
    Friend WithEvents Tree_View As System.Windows.Forms.TreeView
    Friend WithEvents Progress_Bar As System.Windows.Forms.ProgressBar
    Friend WithEvents Lbl As System.Windows.Forms.Label
    Friend WithEvents Menu_Serv As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_VV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_MMYYYY As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗагрузкаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Load_TXT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Load_XLS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ИмпортэкспортБазыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Import As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Export As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Summ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_ChangeCod As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Format As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Calc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_App As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Edit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Rename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Del As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Paket As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Razdel_APP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Razdel_Ren As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Razdel_Del As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuOtch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Form As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_FormCod As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_FormData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_FormAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_EditDoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Reorg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Update As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Mail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Exp_Period As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Otch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_OtchPer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Imp_All_Period As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_LOG_PERIOD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Удаление As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_УдалениеПодр0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Уд_Подр As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Load_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Load_allTXT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Архивировать As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Сравнение As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_СгруппироватьПоПодразделениям As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Классификатор As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Классификатор_Редактировать As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Классификатор_ПрошлыеГоды As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_ФормированиеСумматоров As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ПоОднойГрафеДляВсехПодразделенийToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_ВВОД_ДАННЫХ As System.Windows.Forms.ToolStripMenuItem

End Class
