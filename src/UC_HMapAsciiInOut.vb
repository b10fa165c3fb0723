' Declares a Windows Forms user control whose designer-generated part holds the text boxes, check
' boxes, combo boxes, panels and buttons for ASCII and CSV point import and export settings, plus
' a few private state fields. The constructor must run InitializeComponent before the WithEvents
' controls can be used, and Dispose releases the designer's component container before handing off
' to the base UserControl.
Imports System.Windows.Forms
Imports HMapVerkDB2
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports HMap.UTM.BusinessAccess

Imports Teigha.Geometry
Imports TORTERIOBricsCADTextLesbar.DataImportStructure

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UC_HMapAsciiInOut
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers in the partial class attach to these controls with Handles clauses;
    ''' each field stays Nothing until InitializeComponent creates it.
    ''' </summary>
    Friend WithEvents TXT_AsciiInOut_DecPlacesCoordiantes As TextBox
    Friend WithEvents Label18 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents CMD_AsciiFile_Export As Button
    Friend WithEvents Panel6 As Panel
    Friend WithEvents TXT_AsciiImport_DefaultSymbolName As TextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents Label19 As Label
    Friend WithEvents TXT_AsciiImport_DefaultLayerName As TextBox
    Friend WithEvents CHK_AsciiImport_ToCombinedLayer As CheckBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents COMB_AsciiImport_LayerFieldName As ComboBox
    Friend WithEvents CHK_AsciiOut_ExcludeNoPNR As CheckBox
    Friend WithEvents CHK_AsciiIn_ExcludeNoPNR As CheckBox
    Friend WithEvents TXT_AsciiInOut_MultiplikatorZ As TextBox
    Friend WithEvents TXT_AsciiInOut_MultiplikatorY As TextBox
    Friend WithEvents TXT_AsciiInOut_MultiplikatorX As TextBox
    Friend WithEvents TXT_AsciiInOut_RemovableLeadingChars As TextBox
    Friend WithEvents PAN_AsciiImport_UseBlockNameFromList As Panel
    Friend WithEvents COMB_AsciiImport_UseBlockNameFromList As ComboBox
    Friend WithEvents CHK_AsciiImport_UseBlockNameFromList As CheckBox
    Friend WithEvents CMD_Filter As Button
    Friend WithEvents CHK_AsciiOut_WriteZ0as0 As CheckBox
    Friend WithEvents Label20 As Label
    Friend WithEvents TXT_AsciiPntLayerNameFrom As TextBox
    Friend WithEvents TXT_AsciiPntLayerNameTo As TextBox
    Friend WithEvents Panel3 As Panel
    Friend WithEvents COMB_LayerSourceToUseForImport As ComboBox
    Friend WithEvents CMD_AcadPnts_to_HMapSymb As Button
    Friend WithEvents TXT_AsciiPntImport_CsvSeparator As TextBox
    Friend WithEvents CHK_AsciiPntImport_IsCSV As CheckBox
    Friend WithEvents TXT_AsciiPntDatumTo As TextBox
    Friend WithEvents Label21 As Label
    Friend WithEvents TXT_AsciiPntDatumFrom As TextBox

    Private pFormatConfFile As String = ""
    ''' <summary>
    ''' A relative folder path, so it gives a full location only once it is combined with a base
    ''' directory.
    ''' </summary>
    Private Const CodeListSubDir As String = "HMapNET\HMapCodeLists"

    ''' <summary>
    ''' Size is a value type, so this starts as an explicit 0 by 0 size rather than Nothing.
    ''' </summary>
    Private pPrevSize As New Size(0, 0)

    Private CodeImportType As String = ""

    ''' <summary>
    ''' The flag starts False and the filtered content starts empty, so the pair begins in an
    ''' unfiltered state.
    ''' </summary>
    Private pFilteredImport As Boolean = False
    Private pFilteredFileContent As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components is Nothing when the designer added no non-visual components, so the check
        ' avoids a null call. disposing is False when the call comes from a finalizer, and managed
        ' objects are left alone then.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in every case, so the control's own handle and child controls are
        ' released as well.
        MyBase.Dispose(disposing)
    End Sub

End Class
