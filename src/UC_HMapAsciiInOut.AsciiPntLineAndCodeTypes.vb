' Turns a drawing block into one fixed-width line of a point text file, and parses
' semicolon-separated code list lines into code items. getPntFileLine checks the block's symbol
' entry and the export settings, then writes each attribute into the column range given by the
' control's From/To text boxes through setFieldToLine. setFieldToLine formats strings, integers,
' doubles and dates and splices them into the line. The code item classes share a base that
' normalizes the code and gives each instance a sortable order string from one shared counter.
' getCodeItem finds the first matching item in a sorted list.
Imports HMapOrderDB
Imports Microsoft.VisualBasic.FileIO
Imports HMapConfiguration
Imports HMapConfiguration.Type2Params
Imports HMapObjects
Imports TORTERIO.Controls
Imports TORTERIO_RegUpdate.BricsCadCommands

Partial Public Class UC_HMapAsciiInOut
    Inherits System.Windows.Forms.UserControl

    Partial Friend Class AsciiPnt
        ''' <summary>
        ''' Fields are written one after another into the same string, so where column ranges
        ''' overlap the later write wins. PntX and PntY use the coordinate decimal places, while
        ''' PntZ uses the height setting.
        ''' </summary>
        Friend Shared Function getPntFileLine(ByRef UC As UC_HMapAsciiInOut, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef HMapBl As HMapObjects.HMapBlock, ByVal LineLength As Integer) As String
            ' Starts as LineLength spaces. A block with no TORTERIOKey_ entry, or with
            ' OutputToAscii other than 1, gets this blank line back. Only the PNR rule below
            ' returns an empty string.
            Dim RetVal As String = Space(LineLength)
            If HMapSymbols.HMapBlockInfos.Contains("TORTERIOKey_" & HMapBl.Name.Trim.ToUpper) Then
                Dim BlInfo As Type2Block = HMapSymbols.HMapBlockInfos.Item("TORTERIOKey_" & HMapBl.Name.Trim.ToUpper)
                If BlInfo.OutputToAscii = 1 Then
                    ' The PNR test here trims, so a PNR of only spaces counts as missing, and
                    ' without the setting the block yields an empty string.
                    If My.Settings.HMapAsciiInOut_ExportIncludeNoPNR OrElse (HMapBl("PNR") IsNot Nothing AndAlso HMapBl("PNR").ToString.Trim.Length > 0) Then

                        Try
                            If HMapBl("PNR") IsNot Nothing AndAlso CStr(HMapBl("PNR")).Length > 0 Then RetVal = setFieldToLine(RetVal, CStr(HMapBl("PNR")), UC.TXT_PNrFrom, UC.TXT_PNrTo, "", 0, Nothing)
                            If HMapBl.CodeInternal.Length > 0 Then RetVal = setFieldToLine(RetVal, HMapBl.CodeInternal, UC.TXT_CodeFrom, UC.TXT_CodeTo, "", 0, Nothing)
                            ' Name goes to the same Code columns as CodeInternal just above, so it
                            ' replaces that text whenever both are written.
                            RetVal = setFieldToLine(RetVal, HMapBl.Name, UC.TXT_CodeFrom, UC.TXT_CodeTo, "", 0, Nothing)
                            If HMapBl("DESC") IsNot Nothing AndAlso CStr(HMapBl("DESC")).Length > 0 Then RetVal = setFieldToLine(RetVal, CStr(HMapBl("DESC")), UC.TXT_DescFrom, UC.TXT_DescTo, "", 0, Nothing)
                            RetVal = setFieldToLine(RetVal, HMapBl.PntX, UC.TXT_XFrom, UC.TXT_XTo, UC.TXT_AsciiInOut_DecSepX.Text, CInt(Val(UC.TXT_AsciiInOut_DecPlacesCoordiantes.Text)), UC.TXT_AsciiInOut_MultiplikatorX)
                            RetVal = setFieldToLine(RetVal, HMapBl.PntY, UC.TXT_YFrom, UC.TXT_YTo, UC.TXT_AsciiInOut_DecSepY.Text, CInt(Val(UC.TXT_AsciiInOut_DecPlacesCoordiantes.Text)), UC.TXT_AsciiInOut_MultiplikatorY)
                            ' A height of exactly 0 leaves the Z columns blank unless ExportH0as0
                            ' is set.
                            If HMapBl.PntZ <> 0 OrElse My.Settings.HMapAsciiInOut_ExportH0as0 Then RetVal = setFieldToLine(RetVal, HMapBl.PntZ, UC.TXT_ZFrom, UC.TXT_ZTo, UC.TXT_AsciiInOut_DecSepZ.Text, CInt(Val(UC.TXT_AsciiInOut_DecPlacesHeight.Text)), UC.TXT_AsciiInOut_MultiplikatorZ)
                            ' A value that upper-cases to the literal KGNR is left out, and the
                            ' two lines after this apply the same test.
                            If HMapBl("KGNR") IsNot Nothing AndAlso CStr(HMapBl("KGNR")).Length > 0 AndAlso CStr(HMapBl("KGNR")).ToUpper <> "KGNR" Then RetVal = setFieldToLine(RetVal, CStr(HMapBl("KGNR")), UC.TXT_KGNrFrom, UC.TXT_KGNrTo, "", 0, Nothing)
                            If HMapBl("DKM_VHW") IsNot Nothing AndAlso CStr(HMapBl("DKM_VHW")).Length > 0 AndAlso CStr(HMapBl("DKM_VHW")).ToUpper <> "KGNR" Then RetVal = setFieldToLine(RetVal, CStr(HMapBl("DKM_VHW")), UC.TXT_VHWFrom, UC.TXT_VHWTo, "", 0, Nothing)
                            If HMapBl("DKM_IND") IsNot Nothing AndAlso CStr(HMapBl("DKM_IND")).Length > 0 AndAlso CStr(HMapBl("DKM_IND")).ToUpper <> "KGNR" Then RetVal = setFieldToLine(RetVal, CStr(HMapBl("DKM_IND")), UC.TXT_IndFrom, UC.TXT_IndTo, "", 0, Nothing)
                            If HMapBl.LCodeInternal.Length > 0 Then RetVal = setFieldToLine(RetVal, HMapBl.LCodeInternal, UC.TXT_LCodeFrom, UC.TXT_LCodeTo, "", 0, Nothing)
                            RetVal = setFieldToLine(RetVal, HMapBl.LayerName, UC.TXT_AsciiPntLayerNameFrom, UC.TXT_AsciiPntLayerNameTo, "", 0, Nothing)
                            ' DATUM is passed as the raw object, so setFieldToLine picks the
                            ' format from its type; a value that is not String, Int32, Double or
                            ' DateTime ends up as blanks over its columns.
                            If HMapBl("DATUM") IsNot Nothing Then RetVal = setFieldToLine(RetVal, HMapBl("DATUM"), UC.TXT_AsciiPntDatumFrom, UC.TXT_AsciiPntDatumTo, "", 0, Nothing)
                        Catch ex As Exception
                            ' Any failure, such as a column start beyond the line or a value that
                            ' cannot be converted, drops all fields already written and returns
                            ' the blank line.
                            RetVal = Space(LineLength)
                        End Try
                    Else
                        RetVal = ""
                    End If
                End If
            End If
            Return RetVal
        End Function

        ''' <summary>
        ''' Writes Value into the 1-based inclusive columns ContStart to ContEnd of LineStr and
        ''' returns the new string. Empty or non-numeric bounds read as 0, which leaves the line
        ''' unchanged; Value must not be Nothing, since its type is read first.
        ''' </summary>
        Private Shared Function setFieldToLine(ByVal LineStr As String, ByVal Value As Object, ByRef ContStart As TextBox, ByRef ContEnd As TextBox, ByVal DecSep As String, ByVal DecPlaces As Integer, ByVal Multiplikator As TextBox) As String
            Dim RetVal As String = LineStr

            If ContStart.Text IsNot Nothing AndAlso ContEnd.Text IsNot Nothing Then
                Dim StartVal As Integer = CInt(Val(ContStart.Text))
                Dim EndVal As Integer = CInt(Val(ContEnd.Text))
                Dim CorLength As Integer = EndVal - StartVal
                Dim M As Double = 1
                If Multiplikator IsNot Nothing Then
                    ' Val reads only a dot as decimal point, so a comma is swapped first; a zero,
                    ' negative or unreadable factor keeps M at 1.
                    Dim tm As Double = Val(Multiplikator.Text.Trim.Replace(",", "."))
                    If tm > 0 Then M = tm
                End If
                    If StartVal > 0 AndAlso CorLength >= 0 AndAlso EndVal > 0 Then
                        Dim InsStr As String = ""
                        Dim Dummy As String = Value.GetType.ToString
                        If Dummy = GetType(System.String).ToString Then
                            InsStr = Value.ToString
                        ElseIf Dummy = GetType(System.Int32).ToString Then
                            ' Int32 text is cut to CorLength characters, one less than the field
                            ' width, so the last column stays blank: columns 1 to 5 and 123456
                            ' give "1234 ".
                            InsStr = Value.ToString.PadRight(CorLength).Substring(0, CorLength)
                        ElseIf Dummy = GetType(System.Double).ToString Then
                            If DecPlaces >= 0 Then
                                ' Example: PntX 12345.678 with factor 1000 and 3 places gives
                                ' 12.346, written with the current culture's decimal separator.
                                InsStr = Format(Val(Value) / M, "0." & StrDup(DecPlaces, "0"))
                            Else
                                InsStr = (Val(Value) / M).ToString
                            End If
                            ' Only commas are replaced, so DecSep takes effect only when the
                            ' current culture formats with a decimal comma.
                            If DecSep.Length > 0 Then InsStr = Replace(InsStr, ",", DecSep)
                        ElseIf Dummy = GetType(System.DateTime).ToString Then
                            InsStr = Format(Value, My.Settings.HMap_DateFormat)
                        End If
                        ' Pads or cuts to exactly the field width: From 5 and To 8 give CorLength
                        ' 3 and a 4-character text placed at indexes 4 to 7.
                        InsStr = InsStr.ToString.PadRight(CorLength + 1).Substring(0, CorLength + 1)
                        If InsStr.Length > 0 Then
                            If EndVal < RetVal.Length Then
                                RetVal = RetVal.Substring(0, StartVal - 1) & InsStr & RetVal.Substring(EndVal)
                            Else
                                ' When the field reaches or passes the line end, the rest of the
                                ' line is dropped and the result can be longer than the input.
                                RetVal = RetVal.Substring(0, StartVal - 1) & InsStr
                            End If
                        End If
                    End If
            End If

            Return RetVal
        End Function
    End Class

    ''' <summary>
    ''' Base for parsed code list entries. Code is trimmed and upper-cased. CodeOrder comes from an
    ''' 8-digit counter shared by all instances, so the strings sort in creation order up to
    ''' 99999999; a non-empty given order is put in front of it, so entries sort by that order
    ''' first and lines with the same order stay apart.
    ''' </summary>
    Public Class HMapCodeTypeItemBase
        ''' <summary>
        ''' Shared by all instances and both constructors, and never reset, so orders keep rising
        ''' for the life of the process.
        ''' </summary>
        Private Shared pCODE_ODER_Counter As Integer = 0

        Private pCODE As String = ""
        Private pCODE_ORDER As String = ""
        Friend pSYMBCOMMAND As String = ""
        Friend pSYMBNAME As String = ""

        Public Sub New(ByVal CodeStr As String)
            pCODE_ODER_Counter += 1
            pCODE_ORDER = Format(pCODE_ODER_Counter, "00000000")
            pCODE = CodeStr.Trim.ToUpper
        End Sub

        Public Sub New(ByVal CodeStr As String, ByVal CodeOrder As String)
            pCODE_ODER_Counter += 1
            pCODE_ORDER = Format(pCODE_ODER_Counter, "00000000")
            ' The given order sorts as text: order 10 with counter 5 gives 1000000005, and an
            ' order 9 sorts after it because 9 follows 1.
            If CodeOrder IsNot Nothing AndAlso CodeOrder.Trim.Length > 0 Then pCODE_ORDER = CodeOrder.Trim & pCODE_ORDER
            pCODE = CodeStr.Trim.ToUpper
        End Sub

        Public ReadOnly Property CodeOrder() As String
            Get
                Return pCODE_ORDER
            End Get
        End Property

        Public ReadOnly Property Code() As String
            Get
                Return pCODE
            End Get
        End Property

        ''' <summary>
        ''' Scans the list values in key order and returns the first item whose Code equals, or
        ''' starts with, the trimmed upper-cased Code; CompareType is matched case-insensitively. An
        ''' unknown CompareType, an empty or Nothing list, or no match returns Nothing, and with
        ''' STARTSWITH an empty Code matches the first item.
        ''' </summary>
        Friend Shared Function getCodeItem(ByRef CodeList As SortedList(Of String, HMapCodeTypeItemBase), ByVal Code As String, ByVal CompareType As String) As HMapCodeTypeItemBase
            Dim RetVal As HMapCodeTypeItemBase = Nothing
            If CodeList IsNot Nothing AndAlso CodeList.Count > 0 Then
                For Each CodeItem As HMapCodeTypeItemBase In CodeList.Values
                    Select Case CompareType.ToUpper
                        Case "EQUALS"
                            If CodeItem.Code = Code.Trim.ToUpper Then
                                RetVal = CodeItem
                                Exit For
                            End If
                        Case "STARTSWITH"
                            If CodeItem.Code.StartsWith(Code.Trim.ToUpper) Then
                                RetVal = CodeItem
                                Exit For
                            End If
                    End Select
                Next

            End If
            Return RetVal
        End Function
    End Class

    ''' <summary>
    ''' Built from Code;SymbolName;Result with the result optional; a line with fewer than two
    ''' fields throws in the constructor. The symbol command is fixed to BlInsert.
    ''' </summary>
    Private Class HMapCodeType00Item
        Inherits HMapCodeTypeItemBase

        Private pCODE_RESULT As String

        Public Sub New(ByVal CodeLine As String)
            MyBase.New(CodeLine.Split(";"c)(0))
            pSYMBCOMMAND = "BlInsert"
            Dim LineArr() As String = CodeLine.Split(";"c)
            pSYMBNAME = LineArr(1)
            ' Without a third field CodeResult stays Nothing.
            If LineArr.GetLength(0) > 2 Then pCODE_RESULT = LineArr(2)
        End Sub

        Public ReadOnly Property CodeResult() As String
            Get
                Return pCODE_RESULT
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Built from a line whose first field is the code and second the sort order; further fields
    ''' fill symbol, line and polygon settings in fixed positions.
    ''' </summary>
    Private Class HMapCodeType01Item
        Inherits HMapCodeTypeItemBase

        Private pSYMBCOMMANDPARAMETER As String
        Private pSYMBLAYER As String
        Private pSYMBSCALE As String
        Private pSYMBROT As String
        Private pLINECOMMAND As String
        Private pLINECOMMANDPARAMETER As String
        Private pLINELAYER As String
        Private pPOLYGONCOMMAND As String
        Private pPOLYGONCOMMANDPARAMETER As String
        Private pPOLYGONLAYER As String
        Private pPOLYGONFILLTYPE As String
        Private pPOLYGONFILLSCALE As String
        Private pPOLYGONFILLROT As String
        Private pDESCRIPTION As String

        Public Sub New(ByVal CodeLine As String)
            MyBase.New(CodeLine.Split(";"c)(0), CodeLine.Split(";"c)(1))
            Dim LineArr() As String = CodeLine.Split(";"c)
            ' Absent fields leave the inherited symbol fields as empty strings, while this class's
            ' own fields stay Nothing.
            If LineArr.GetLength(0) > 2 Then pSYMBCOMMAND = LineArr(2)
            If LineArr.GetLength(0) > 3 Then pSYMBCOMMANDPARAMETER = LineArr(3)
            If LineArr.GetLength(0) > 4 Then pSYMBNAME = LineArr(4)
            If LineArr.GetLength(0) > 5 Then pSYMBLAYER = LineArr(5)
            If LineArr.GetLength(0) > 6 Then pSYMBSCALE = LineArr(6)
            If LineArr.GetLength(0) > 7 Then pSYMBROT = LineArr(7)
            If LineArr.GetLength(0) > 8 Then pLINECOMMAND = LineArr(8)
            If LineArr.GetLength(0) > 9 Then pLINECOMMANDPARAMETER = LineArr(9)
            If LineArr.GetLength(0) > 10 Then pLINELAYER = LineArr(10)
            If LineArr.GetLength(0) > 11 Then pPOLYGONCOMMAND = LineArr(11)
            If LineArr.GetLength(0) > 12 Then pPOLYGONCOMMANDPARAMETER = LineArr(12)
            If LineArr.GetLength(0) > 13 Then pPOLYGONLAYER = LineArr(13)
            If LineArr.GetLength(0) > 14 Then pPOLYGONFILLTYPE = LineArr(14)
            If LineArr.GetLength(0) > 15 Then pPOLYGONFILLSCALE = LineArr(15)
            If LineArr.GetLength(0) > 16 Then pPOLYGONFILLROT = LineArr(16)
            If LineArr.GetLength(0) > 17 Then pDESCRIPTION = LineArr(17)
        End Sub

    End Class

End Class
