Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnReplace_Text__Select_Source_ExcelFile As Button
    Friend WithEvents Label54 As Label
    Friend WithEvents txtReplace_Text__Select_Source_ExcelFile As TextBox
    Friend WithEvents Label55 As Label
    Friend WithEvents Label56 As Label
    Friend WithEvents Label57 As Label
    Friend WithEvents txtReplace_Text__SheetNumber As TextBox
    Friend WithEvents txtReplace_Text__ReplaceTextColumn As TextBox
    Friend WithEvents txtReplace_Text__StartAtRow As TextBox
    Friend WithEvents txtReplace_Text__FindTextColumn As TextBox
    Friend WithEvents radReplace_Text__Multiple_Pairs As RadioButton
    Friend WithEvents radReplace_Text__1Pair As RadioButton
    Friend WithEvents btnReplace_Text__NoneSelect As Button
    Friend WithEvents btnReplace_Text__Select As Button
    Friend WithEvents HelpAndVersion1 As HelpAndVersion
    Friend WithEvents TabPage22 As TabPage
    Friend WithEvents GroupBox25 As GroupBox
    Friend WithEvents GroupBox26 As GroupBox
    Friend WithEvents radLoad_List_from_Excel_Auto__Duplicates As RadioButton
    Friend WithEvents RadioButton2 As RadioButton
    Friend WithEvents Label58 As Label
    Friend WithEvents Label59 As Label
    Friend WithEvents Label60 As Label
    Friend WithEvents txtLoad_List_from_Excel_Auto__ReadStartAtRow As TextBox
    Friend WithEvents txtLoad_List_from_Excel_Auto__ReadLookUpColumn As TextBox
    Friend WithEvents txtLoad_List_from_Excel_Auto__ReadSheetNumber As TextBox
    Friend WithEvents btnLoad_List_from_Excel_Auto__Select_Folder As Button
    Friend WithEvents txtLoad_List_from_Excel_Auto__Select_Folder As TextBox
    Friend WithEvents GroupBox27 As GroupBox
    Friend WithEvents btnLoad_List_from_Excel_Auto__Select_Folder_Move_Excel As Button
    Friend WithEvents txtLoad_List_from_Excel_Auto__Move_Excel_After As TextBox
    Friend WithEvents TabPage23 As TabPage
    Friend WithEvents GroupBox28 As GroupBox
    Friend WithEvents Label61 As Label
    Friend WithEvents Label62 As Label
    Friend WithEvents Label63 As Label
    Friend WithEvents GroupBox29 As GroupBox
    Friend WithEvents btnXref_RePath__Select_New_Path As Button
    Friend WithEvents txtXref_RePath__New_Path As TextBox
    Friend WithEvents Label64 As Label
    Friend WithEvents txtRestart_AutoCAD_After As TextBox
    Friend WithEvents ErrorProvider1 As ErrorProvider
    Friend WithEvents chkExport_Include_layout_name As CheckBox
End Class
