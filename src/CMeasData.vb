' Holds measurement records in a DataTable whose columns are generated from the enmField names,
' and exports them to a Shift_JIS CSV file. The constructor derives each column's type from the
' first three letters of its name. WriteFile writes one header line from FILE_FIELD_NAME and then
' one line per row, picking values in the order given by FILE_FIELD_IDX. Callers fill and read
' rows through MeasData, which hands out the live table, and Clear empties it between runs.
Imports System.IO

Public Class CMeasData

    '--- DataTable列名(DB名称)とデータ型記述
    ' int***で始まるとき整数型、dbl***で始まるとき実数型それ以外は文字列型
    ' これが存在するためEnumDataColumnで並び順による制限をつけない
    ' EnumDataColumnの内容を変えただけで他の変更は不要となるように
    Public Enum enmField
        ''' <summary>
        ''' Each name's first three letters set its column type in New, and GetNames returns the
        ''' names in value order, so a column's index equals its enum value, which WriteFile relies
        ''' on when it indexes a row with an enmField.
        ''' </summary>
        intResult           ' 判定
        intCowNo            ' 個体No.
        strDate             ' 日付
        strTime             ' 時刻
        dblAbsRgtFrt        ' 絶対値 右前
        dblAbsRgtAft        ' 絶対値 右後
        dblAbsLftFrt        ' 絶対値 左前
        dblAbsLftAft        ' 絶対値 左後
        dblDifRgtFrt        ' 差分 右前
        dblDifRgtAft        ' 差分 右後
        dblDifLftFrt        ' 差分 左前
        dblDifLftAft        ' 差分 左後
        '--- 以下はファイルに書かないフィールド
        intNo               ' 判定
        strResult           ' 判定
    End Enum

    ''' <summary>
    ''' Header labels for the CSV; entry i labels the column FILE_FIELD_IDX(i), so both arrays must
    ''' keep the same 13 entries in the same order.
    ''' </summary>
    Private FILE_FIELD_NAME() As String = { _
                                              "No.", _
                                              "Result", _
                                              "Cow No.", _
                                              "DATE", _
                                              "TIME", _
                                              "ABS Right front", _
                                              "ABS After right", _
                                              "ABS Left front", _
                                              "ABS After left", _
                                              "DIF Right front", _
                                              "DIF After right", _
                                              "DIF Left front", _
                                              "DIF After left" _
                                          }

    ''' <summary>
    ''' Columns written per row, by enum value; intResult is not among them while intNo and
    ''' strResult are.
    ''' </summary>
    Private FILE_FIELD_IDX() As enmField = { _
                                               enmField.intNo, _
                                               enmField.strResult, _
                                               enmField.intCowNo, _
                                               enmField.strDate, _
                                               enmField.strTime, _
                                               enmField.dblAbsRgtFrt, _
                                               enmField.dblAbsRgtAft, _
                                               enmField.dblAbsLftFrt, _
                                               enmField.dblAbsLftAft, _
                                               enmField.dblDifRgtFrt, _
                                               enmField.dblDifRgtAft, _
                                               enmField.dblDifLftFrt, _
                                               enmField.dblDifLftAft _
                                           }

    Private mMeasData As New DataTable

    Public ReadOnly Property MeasData() As DataTable
        Get
            ' Returns the internal table itself, so rows that callers add or change are what
            ' WriteFile exports.
            Return (mMeasData)
        End Get
    End Property

    Public ReadOnly Property DataCount() As Integer
        Get
            Return (mMeasData.Rows.Count)
        End Get
    End Property

    Public Sub New()
        '--- 列定義作成
        With mMeasData.Columns
            Dim type_fld As Type
            Dim type_nm As String

            For Each fld_nm As String In System.Enum.GetNames(GetType(enmField))
                ' For example "dblAbsRgtFrt" gives "dbl" and a Double column; a name with an
                ' unknown prefix makes the constructor throw, and a name under three letters makes
                ' Substring throw.
                type_nm = fld_nm.Substring(0, 3)
                Select Case type_nm
                    Case "int"
                        type_fld = GetType(Integer)
                    Case "dbl"
                        type_fld = GetType(Double)
                    Case "str"
                        type_fld = GetType(String)
                    Case Else
                        Throw New Exception("データ列定義の型エラー")
                End Select
                .Add(fld_nm, type_fld)
            Next
        End With
    End Sub

    Public Sub Clear()
        ' Removes all rows but keeps the column definitions made in New.
        mMeasData.Clear()
    End Sub

    Public Function WriteFile(ByVal file_nm As String) As Boolean
        Dim ret_val As Boolean = True

        Try
            ' False overwrites any existing file; the text is encoded as Shift_JIS.
            Using fs As New StreamWriter(file_nm, False, System.Text.Encoding.GetEncoding("Shift_jis"))
                '--- ファイルヘッダ
                With fs
                    Dim out_str As String
                    Dim fld_nm As String

                    out_str = Nothing
                    ' The header line is built one label at a time, each line starting from
                    ' Nothing.
                    For Each fld_nm In FILE_FIELD_NAME
                        out_str = CsvJoinNum(out_str, fld_nm)
                    Next
                    .WriteLine(out_str)

                    '--- 明細
                    For Each dr As DataRow In mMeasData.Rows
                        Dim i_col As Integer
                        Dim fld_no As enmField

                        out_str = Nothing
                        For i_col = 0 To FILE_FIELD_IDX.GetUpperBound(0)
                            fld_no = FILE_FIELD_IDX(i_col)
                            ' An enmField passed to the row converts to its Integer value and
                            ' selects the column by position; a field never set is DBNull, whose
                            ' ToString is empty, so it is written as an empty field.
                            out_str = CsvJoinNum(out_str, dr(fld_no).ToString)
                        Next
                        .WriteLine(out_str)
                    Next

                    .Close()
                End With
            End Using

            '--- エラー
        Catch ex As Exception
            ' Any failure while opening or writing is shown through ErrMsg with the file name and
            ' the outer and inner exception messages, and makes the function return False; a
            ' partly written file is left as it is.
            Dim inr_msg As String = ""

            If (Not ex.InnerException Is Nothing) Then
                inr_msg = ex.InnerException.Message
            End If
            ErrMsg(MSG_ERR_FILE_WT & vbCrLf & file_nm & vbCrLf & vbCrLf & ex.Message & vbCrLf & inr_msg, MsgBoxStyle.Critical, "")
            ret_val = False
        End Try

        Return (ret_val)
    End Function

End Class
