' Builds the text of one INSERT statement for table JYTZM in the shared field mstrSQL. The values
' come from one Data_M item and from class-level values: the company mintKaisya, the key parts of
' mudtKey (S_DATE, TENPO, SEQ), the terminal number mintTNMTNO and the program ID mstrPGMID. The
' column list and the VALUES list are appended as two parallel sequences, so a column added in one
' must be added at the same position in the other. Numbers are concatenated as plain text, and
' text values are wrapped in single quotes with any embedded quote doubled. The second method
' turns a row index into that row's data for the update builder.
Imports clsCommDB
Imports clsSNAME
Imports System.Math

Partial Public Class ClsJYTZM


    '-----------------------------------------------------------------------
    '機能      :売上値下手書更新用SQL作成（INSERT）
    '           パラメータの引き数分し作成
    '-----------------------------------------------------------------------
    '引き数    :入力内容
    '           入：ITEM　　：更新する内容
    '-----------------------------------------------------------------------
    Private Sub subMakeSQL_Insert_M(Item As Data_M)
        '色名称とサイズ名称はバイト数でカットする
        Dim strCOLORNAME As String = ""
        Dim strSSIZE As String = ""
        ' The cut results are kept in locals and quoted further down. Cutting happens before
        ' quotes are doubled, so the doubling does not count against the 10-byte limit and cannot
        ' be split in half by the cut.
        strCOLORNAME = Fncバイトカット(Item.strCOLONAME, 10)
        strSSIZE = Fncバイトカット(Item.strSIZENAME, 10)

        ' mstrSQL is cleared because every later step appends with +=. Without this, a previous
        ' statement would stay in front of the new one. The caller must use the finished text
        ' before the next build overwrites it.
        mstrSQL = ""
        mstrSQL += " INSERT INTO JYTZM  ( "


        ' Column order here sets the order the VALUES section must follow; the first entry has no
        ' leading comma and every later one starts with a comma.
        mstrSQL += "  KAISYA  "
        mstrSQL += " ,S_DATE  "
        mstrSQL += " ,TENPO   "
        mstrSQL += " ,SEQ     "
        mstrSQL += " ,KUBN    "
        mstrSQL += " ,MKUBN    "
        mstrSQL += " ,KYAKU   "
        mstrSQL += " ,CCD     "
        mstrSQL += " ,DDATE   "
        mstrSQL += " ,DENP    "
        mstrSQL += " ,GYO        "
        mstrSQL += " ,BGYO       "
        mstrSQL += " ,TANTO      "
        mstrSQL += " ,SIIRE      "
        mstrSQL += " ,MAKER      "
        mstrSQL += " ,BUMON      "
        mstrSQL += " ,KYKSU      "
        mstrSQL += " ,JAN        "
        mstrSQL += " ,MIX        "
        mstrSQL += " ,ITAK       "
        mstrSQL += " ,TOKUBAI    "
        mstrSQL += " ,TAXKUBN    "
        mstrSQL += " ,KOSU       "
        mstrSQL += " ,DKIN       "
        mstrSQL += " ,DKINS      "
        mstrSQL += " ,UKIN       "
        mstrSQL += " ,UKINS      "
        mstrSQL += " ,URKIN      "
        mstrSQL += " ,URKINS     "

        ' These totals line up with decDKEI through decURKES in the values. URKEI and URKEIS take
        ' decURKEN and decURKES.
        mstrSQL += " ,DKEI       "
        mstrSQL += " ,DKEIS      "
        mstrSQL += " ,UKEI       "
        mstrSQL += " ,UKEIS      "
        mstrSQL += " ,URKEI      "
        mstrSQL += " ,URKEIS     "

        mstrSQL += " ,NKUBN      "
        mstrSQL += " ,NEBK       "
        mstrSQL += " ,NEBKS      "

        mstrSQL += " ,SKEIANBN   "
        mstrSQL += " ,MIXANBN    "
        mstrSQL += " ,TAXANBN    "
        mstrSQL += " ,KYKSO      "
        mstrSQL += " ,KYKSO1     "
        mstrSQL += " ,UTIME      "
        mstrSQL += " ,ZKOSIN     "
        mstrSQL += " ,HINBAN  "
        mstrSQL += " ,COLONO  "
        mstrSQL += " ,SIZENO  "
        mstrSQL += " ,KISETU  "

        mstrSQL += " ,COLOR "
        mstrSQL += " ,SSIZE "

        mstrSQL += " ,SENDFLAG "
        mstrSQL += " ,KAKFLAG  "
        mstrSQL += " ,ENDFLAG  "
        mstrSQL += " ,UDATE    "
        mstrSQL += " ,HDATE    "
        mstrSQL += " ,EDATE    "

        mstrSQL += " ,RITU     "
        mstrSQL += " ,HADENP   "
        mstrSQL += " ,HAGYO    "

        mstrSQL += "  ,NOKOSU "
        mstrSQL += "  ,NODATE "
        mstrSQL += "  ,DEKOSU "
        mstrSQL += "  ,DEDATE "
        mstrSQL += "  ,NCSVDATE "
        mstrSQL += "  ,DCSVDATE "
        mstrSQL += "  ,SONOTA1  "
        mstrSQL += "  ,SONOTA2  "
        mstrSQL += "  ,VDATE    "
        mstrSQL += "  ,MEMO "
        mstrSQL += "  ,COMMENT1 "
        mstrSQL += "  ,COMMENT2 "
        mstrSQL += "  ,COMMENT3 "
        mstrSQL += "  ,COMMENT4 "
        mstrSQL += "  ,COMMENT5 "
        mstrSQL += "  ,COMMENT6 "


        mstrSQL += "  ,IRISUU "
        mstrSQL += "  ,TANI "
        mstrSQL += "  ,TEIKA "
        mstrSQL += "  ,HKUBN "
        mstrSQL += "  ,TKUBN "
        mstrSQL += "  ,TTIME "
        mstrSQL += "  ,JYTANTO "
        mstrSQL += "  ,YSYODENP "
        mstrSQL += "  ,SIDENP "
        mstrSQL += "  ,SIGYO  "
        mstrSQL += "  ,SIKOSU "
        mstrSQL += "  ,HAKOSUU "
        mstrSQL += "  ,TANINM "

        mstrSQL += "  ,OPEN1 "

        mstrSQL += " ,TAXNO "
        mstrSQL += " ,TAXRATE "
        mstrSQL += " ,TAXNO_D "
        mstrSQL += " ,TAXRATE_D "
        mstrSQL += " ,TAXSWITCHFLAG "
        mstrSQL += " ,SYCATA_NM"
        mstrSQL += " ,SETDATE "

        mstrSQL += " ,HENDATE "
        mstrSQL += " ,DELDATE "
        mstrSQL += " ,KOSDATE "
        mstrSQL += " ,KOSTIME "

        mstrSQL += " ,TNMTNO  "
        mstrSQL += " ,PGMID   "
        ' From here each value is appended in column order. The first value has no comma and every
        ' later one is prefixed with " , ", matching the column list.
        mstrSQL += "     )  VALUES (  "

        '会社
        mstrSQL += "   " & mintKaisya
        ' S_DATE
        mstrSQL += " , " & mudtKey.intS_DATE
        ' TENPO
        mstrSQL += " , " & mudtKey.intTENPO
        ' SEQ
        mstrSQL += " , " & mudtKey.intSEQ
        '区分
        mstrSQL += " , " & Item.intKUBN
        '履歴区分
        mstrSQL += " , " & Item.intMKUBN
        '客ＣＤ
        mstrSQL += " , " & Item.lngKYAKU
        'CCD
        mstrSQL += " , " & Item.lngCCD
        '伝票年月日
        mstrSQL += " , " & Item.intDDATE
        '伝票No
        mstrSQL += " , " & Item.lngDENP
        '行
        mstrSQL += " , " & Item.intGYO
        '分類行
        mstrSQL += " , " & Item.intBGYO
        '担当者
        mstrSQL += " , " & Item.lngTANTO
        '仕入先
        mstrSQL += " , " & Item.intSIIRE
        ' MAKER value, kept at the same position as its column.
        mstrSQL += " , " & Item.intMAKER
        '部門
        mstrSQL += " , " & Item.intBUMON
        mstrSQL += " , " & Item.intKYKSU
        'janＣＤ
        mstrSQL += " , " & Item.lngJAN
        mstrSQL += " , " & Item.intMIX
        mstrSQL += " , " & Item.intITAK
        '特売内訳
        mstrSQL += " , " & Item.intTOKUBAI
        '消費税区分
        mstrSQL += " , " & Item.intTAXKUBN
        '個数
        mstrSQL += " , " & Item.decKOSU
        '電卓Ｎ金額
        mstrSQL += " , " & Item.decDKIN
        '電卓Ｎ建値
        mstrSQL += " , " & Item.decDKINS
        '売単Ｎ金額
        mstrSQL += " , " & Item.decUKIN
        '売単Ｎ建値
        mstrSQL += " , " & Item.decUKINS
        '上代金額
        mstrSQL += " , " & Item.decURKIN
        '上代建値
        mstrSQL += " , " & Item.decURKINS
        '電卓計金額
        mstrSQL += " , " & Item.decDKEI
        '電卓計建値
        mstrSQL += " , " & Item.decDKEIS
        '売単計金額
        mstrSQL += " , " & Item.decUKEI
        '売単計建値
        mstrSQL += " , " & Item.decUKEIS
        '上代計金額
        mstrSQL += " , " & Item.decURKEN
        '上代計建値
        mstrSQL += " , " & Item.decURKES
        '値上下区分
        mstrSQL += " , " & Item.intNKUBN
        '値上下額
        mstrSQL += " , " & Item.decNEBK
        '値上下単上代額
        mstrSQL += " , " & Item.decNEBKS
        ' The three allotment columns SKEIANBN, MIXANBN and TAXANBN take the item's decimals in
        ' this order.
        mstrSQL += " , " & Item.decSKEIANBN
        mstrSQL += " , " & Item.decMIXANBN
        mstrSQL += " , " & Item.decTAXANBN
        '客数総数
        mstrSQL += " , " & Item.intKYKSO
        '客数総数1
        mstrSQL += " , " & Item.intKYKSO1
        ' UTIME and ZKOSIN come straight from the item as numbers.
        mstrSQL += " , " & Item.intUTIME
        mstrSQL += " , " & Item.intZKOSIN
        '品番の値で更新
        mstrSQL += " , '" & Replace(Item.strHINBAN, "'", "''") & "'"
        '色番号
        mstrSQL += " , " & Item.intCOLONO
        'サイズ番号
        mstrSQL += " , " & Item.intSIZENO
        '商品季節
        mstrSQL += " , " & Item.intKISETU
        '色名称
        mstrSQL += " ,'" & Replace(strCOLORNAME, "'", "''") & "'"
        'サイズ略称
        mstrSQL += " ,'" & Replace(strSSIZE, "'", "''") & "'"
        'SENDFLAG
        mstrSQL += " , " & Item.intSENDFLAG
        'KAKFLAG
        mstrSQL += " , " & Item.intKAKFLAG
        'ENDFLAG
        mstrSQL += " , " & Item.intENDFLAG
        'ユーザー日付
        mstrSQL += " , " & Item.intUDATE
        'HOST反映日付
        mstrSQL += " , " & Item.intHDATE
        'END反映日付
        mstrSQL += " , " & Item.intEDATE
        '_率(ダミー)
        mstrSQL += " , " & Item.decRITU
        '発注伝票№(ダミー)
        mstrSQL += " , " & Item.intHADENP
        '発注行№(ダミー)
        mstrSQL += " , " & Item.intHAGYO

        ' NOKOSU through VDATE are numeric and are written unquoted in column order.
        mstrSQL += " , " & Item.decNOKOSU
        mstrSQL += " , " & Item.intNODATE
        mstrSQL += " , " & Item.decDEKOSU
        mstrSQL += " , " & Item.intDEDATE
        mstrSQL += " , " & Item.intNCSVDATE
        mstrSQL += " , " & Item.intDCSVDATE
        mstrSQL += " , " & Item.lngSONOTA1
        mstrSQL += " , " & Item.lngSONOTA2
        mstrSQL += " , " & Item.intVDATE
        ' MEMO and COMMENT1 to COMMENT6 are quoted and escaped but not byte-cut, so their full
        ' length goes into the statement.
        mstrSQL += " , '" & Replace(Item.strMEMO, "'", "''") & "'"
        mstrSQL += " , '" & Replace(Item.strCOMMENT1, "'", "''") & "'"
        mstrSQL += " , '" & Replace(Item.strCOMMENT2, "'", "''") & "'"
        mstrSQL += " , '" & Replace(Item.strCOMMENT3, "'", "''") & "'"
        mstrSQL += " , '" & Replace(Item.strCOMMENT4, "'", "''") & "'"
        mstrSQL += " , '" & Replace(Item.strCOMMENT5, "'", "''") & "'"
        mstrSQL += " , '" & Replace(Item.strCOMMENT6, "'", "''") & "'"


        ' IRISUU through HAKOSUU follow the column block of the same order and are written
        ' unquoted.
        mstrSQL += " , " & Item.decIRISUU
        mstrSQL += " , " & Item.intTANI
        mstrSQL += " , " & Item.decTEIKA
        mstrSQL += " , " & Item.intHKUBN
        mstrSQL += " , " & Item.intTKUBN
        mstrSQL += " , " & Item.intTTIME
        mstrSQL += " , " & Item.lngJYTANTO
        mstrSQL += " , " & Item.intYSYODENP
        mstrSQL += " , " & Item.intSIDENP
        mstrSQL += " , " & Item.intSIGYO
        mstrSQL += " , " & Item.decSIKOSU
        mstrSQL += " , " & Item.decHAKOSUU
        ' TANINM is cut to 10 bytes before escaping, the same as the color and size names.
        mstrSQL += " , '" & Replace(Fncバイトカット(Item.strTANINM, 10), "'", "''") & "'"

        ' OPEN1 also gets the 10-byte cut.
        mstrSQL += " , '" & Replace(Fncバイトカット(Item.strOPEN1, 10), "'", "''") & "'"

        ' The tax columns are filled in the order TAXNO, TAXRATE, TAXNO_D, TAXRATE_D,
        ' TAXSWITCHFLAG.
        mstrSQL += " ,  " & Item.intTAXNO
        mstrSQL += " ,  " & Item.decTAXRATE
        mstrSQL += " ,  " & Item.intTAXNO_D
        mstrSQL += " ,  " & Item.decTAXRATE_D
        mstrSQL += " ,  " & Item.intTAXSWITCHFLAG
        ' SYCATA_NM gets a longer cut of 15 bytes, then the quotes are escaped.
        mstrSQL += " ,  '" & Replace(Fncバイトカット(Item.strSYCATA_NM, 15), "'", "''") & "'"

        'データセット時間
        mstrSQL += " , " & Format(Now, "yyyyMMdd")

        ' HENDATE and DELDATE are always inserted as 0, whatever the item holds.
        mstrSQL += " ,0 "
        mstrSQL += " ,0 "
        '更新時間
        Dim dtmNow As Date = Now
        ' KOSDATE and KOSTIME are read from the single captured dtmNow, so both parts come from
        ' the same instant. For example, 2:05:09 PM gives KOSTIME 140509 alongside its 8-digit
        ' date. Separate Now calls could straddle midnight and pair one day's date with the other
        ' day's time. SETDATE above uses its own Now call.
        mstrSQL += " , " & Format(dtmNow, "yyyyMMdd")
        mstrSQL += " , " & Format(dtmNow, "HHmmss")

        ' The terminal number comes from the class field, not from the item.
        mstrSQL += " , " & mintTNMTNO

        'PGMID
        mstrSQL += " , '" & Replace(mstrPGMID, "'", "''") & "'"

        ' This closes the VALUES list, and the statement is complete in mstrSQL. Nothing here runs
        ' it against the database.
        mstrSQL += "     ) "

    End Sub

    '-----------------------------------------------------------------------
    '機能      :売上値下テーブル更新用SQL作成（UPDATE）
    '-----------------------------------------------------------------------
    '引き数    :入力内容
    '           入：intLine : 行番号
    '-----------------------------------------------------------------------
    Private Sub subMakeSQL_UpDate_M(intLine As Integer)


        ' The element of mudtM at intLine is passed to the subMakeSQL_UpDate_M overload whose
        ' parameter matches that element's type, so this method only maps a row number to its row
        ' data.
        subMakeSQL_UpDate_M(mudtM(intLine))

    End Sub
End Class
