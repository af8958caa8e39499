' Declares part of a designer-generated Windows Forms form and its per-instance state: a settings
' object, a late-bound DBX wrapper, a media-name table, integer values and string arrays.
Imports Microsoft.VisualBasic.Logging
Imports Microsoft.Win32

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Const m_iYearVersion As Integer = 2024
    Private m_cMainFormSettings As clsMainFormSettings
    Private m_oDBX As clsObjectDBXLateBind
    Private m_dtMediaName As DataTable
    Private m_iBackgroundPlotVar As Integer
    ''' <summary>
    ''' Stays Nothing until an array is assigned, so indexing it or reading its length before then
    ''' throws.
    ''' </summary>
    Private m_sAllFileNames() As String
    Private sValuesReadFromExcel() As String
    Private m_iInitialFileDiaVar As Integer

    Private components As System.ComponentModel.IContainer

End Class
