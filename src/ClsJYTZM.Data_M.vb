Option Strict Off
Option Explicit On

Imports clsCommDB.clsDB

Partial Public Class ClsJYTZM

    '******************************************************************************
    'Named       : Data_M
    'Notes       : 店別積送越
    '******************************************************************************
    Structure Data_M
        ''' <summary>
        ''' Data_M is a value type, so assigning it or reading it from a List copies every field. A
        ''' changed copy must be stored back to take effect.
        ''' </summary>
        Dim intLine As Integer             '行
        Dim intKUBN As Integer             '区分
        Dim intMKUBN As Integer            '区分（明細）
        Dim lngKYAKU As Long                  '客先
        Dim lngCCD As Long                 'コード
        Dim intDDATE As Integer           '伝票日付
        Dim lngDENP As Long               '伝票番号
        Dim intGYO As Integer             '行
        Dim intBGYO As Integer            '番行
        Dim lngTANTO As Long               '担当者コード
        Dim intSIIRE As Integer           '仕入先
        Dim intMAKER As Integer           'メーカー
        Dim intBUMON As Integer           '部門
        Dim intKYKSU As Integer           '許容数
        Dim lngJAN As Long                   'ＪＡＮコード
        Dim intMIX As Integer             '合算区分
        Dim intITAK As Integer            '委託区分
        Dim intTOKUBAI As Integer         '特売フラグ
        Dim intTAXKUBN As Integer         '課税区分
        Dim decKOSU As Decimal            '個数
        Dim decDKIN As Decimal            '店別金額（売上）
        Dim decDKINS As Decimal           '店別金額（送信）
        Dim decUKIN As Decimal            '卸金額（売上）
        Dim decUKINS As Decimal           '卸金額（送信）
        Dim decURKIN As Decimal           '売上粗利額（売上）
        Dim decURKINS As Decimal          '売上粗利額（送信）
        Dim decDKEI As Decimal            '店別金額計（売上）
        Dim decDKEIS As Decimal           '店別金額計（送信）
        Dim decUKEI As Decimal            '卸金額計（売上）
        Dim decUKEIS As Decimal           '卸金額計（送信）
        Dim decURKEN As Decimal           '粗利額計（売上）
        Dim decURKES As Decimal           '粗利額計（送信）
        Dim intNKUBN As Integer           '値引区分
        Dim decNEBK As Decimal            '値引額（売上）
        Dim decNEBKS As Decimal           '値引額（送信）
        Dim decSKEIANBN As Decimal        '消費税按分（売上）
        Dim decMIXANBN As Decimal         '内消費税等算出分内消費税等分値（売上）
        Dim decTAXANBN As Decimal         '内消費税等分値（売上）
        ''' <summary>
        ''' Typed Decimal despite the int prefix, as are the next two fields, so code reading them
        ''' must not assume Integer.
        ''' </summary>
        Dim intKYKSO As Decimal           '客数
        Dim intKYKSO1 As Decimal           '客数
        Dim intUTIME As Decimal           '売上時間
        Dim intZKOSIN As Integer          '追加行
        ''' <summary>
        ''' String fields in a new Data_M start as Nothing rather than an empty string, so members
        ''' such as Length throw until a value is assigned.
        ''' </summary>
        Dim strHINBAN As String           '品番
        Dim intCOLONO As Integer          'カラーNo
        Dim intSIZENO As Integer          'サイズNo
        Dim intKISETU As Integer          '季節区分
        Dim strCOLONAME As String         'カラー名
        Dim strSIZENAME As String         'サイズ名
        Dim intSENDFLAG As Integer        '送信フラグ
        Dim intKAKFLAG As Integer         '確定済フラグ
        Dim intENDFLAG As Integer         '送信完了フラグ
        Dim intUDATE As Integer           '売上日付
        Dim intHDATE As Integer           '発注日付
        Dim intEDATE As Integer           '予定日付
        Dim decRITU As Decimal            '利益率
        ''' <summary>
        ''' Integer, unlike lngDENP. With Option Strict Off a Long slip number assigns here without
        ''' a cast but throws OverflowException above 2,147,483,647. The same applies to intYSYODENP
        ''' and intSIDENP.
        ''' </summary>
        Dim intHADENP As Integer          '発注伝票番号
        Dim intHAGYO As Integer           '発注行番号
        Dim decNOKOSU As Decimal          '納品個数
        Dim intNODATE As Integer          '納品日付
        Dim decDEKOSU As Decimal          '出荷個数
        Dim intDEDATE As Integer          '出荷日付
        Dim intNCSVDATE As Integer        'ＣＳＶ出力日付（納品）
        Dim intDCSVDATE As Integer        'ＣＳＶ出力日付（売上）
        Dim lngSONOTA1 As Long            'その他１
        Dim lngSONOTA2 As Long            'その他２
        Dim intVDATE As Integer           '確定日付
        Dim strMEMO As String             'メモ
        Dim strCOMMENT1 As String         'コメント１
        Dim strCOMMENT2 As String         'コメント２
        Dim strCOMMENT3 As String         'コメント３
        Dim strCOMMENT4 As String         'コメント４
        Dim strCOMMENT5 As String         'コメント５
        Dim strCOMMENT6 As String         'コメント６
        Dim decIRISUU As Decimal          '入数
        Dim intTANI As Integer            '単位
        Dim decTEIKA As Decimal           '店舗定価
        Dim intHKUBN As Integer            '発行区分
        Dim intTKUBN As Integer            '取引区分
        Dim intTTIME As Integer            '登録時間
        Dim lngJYTANTO As Long      '受領者コード
        Dim intYSYODENP As Integer          '原票番号
        Dim intSIDENP As Integer          '指定伝票番号
        Dim intSIGYO As Integer           '指定伝票行
        Dim decSIKOSU As Decimal          '指定個数
        Dim decHAKOSUU As Decimal         '発行個数
        Dim strTANINM As String           '単位名
        Dim strOPEN1 As String         '備考１(v199)
        ''' <summary>
        ''' Dim already makes structure fields Public, so this field has the same access as the
        ''' rest.
        ''' </summary>
        Public intchkDelete As Integer

        '--ADD-S 2018/07/03 消費税増税対応
        Dim intTAXNO As Integer         '消費税区分
        ''' <summary>
        ''' The _D fields below hold the same tax class and rate at slip level, next to these
        ''' line-level values.
        ''' </summary>
        Dim decTAXRATE As Decimal       '消費税率
        Dim intTAXNO_D As Integer         '消費税区分(伝票単位)
        Dim decTAXRATE_D As Decimal       '消費税率(伝票単位)
        Dim intTAXSWITCHFLAG As Integer   '税切替フラグ
        '--ADD-E 2018/07/03 消費税増税対応
        '--ADD-S 2023/08/17
        Dim strSYCATA_NM As String         '正式仕入型番
        '--ADD-E 2023/08/17
    End Structure


End Class
