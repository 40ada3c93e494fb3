' Stand-in for the company framework "Library" (see README): its enumerations.
Namespace Library
    ''' <summary>
    ''' What CtrlLbl.GetCaption gives when no caption is stored: "" for EmptyText, the key otherwise.
    ''' </summary>
    Public Enum EnumEmptyCaptionBehaviour
        ReturnKey
        None
        eNoChange
        ecbWithName
        EmptyText
        OriginalText
    End Enum

    Public Enum EnumComboType
        None = 0
        ecmDefault
    End Enum

    ''' <summary>
    ''' The session's language, as Login.LangSeqNum holds it.
    ''' </summary>
    Public Enum EnumLangSeq
        English = 1
        BigFive = 2
        SimpleFive = 3
        Lang1 = 1
        Lang2 = 2
        Lang3 = 3
    End Enum

    ''' <summary>
    ''' The look-up a TextboxCombo runs; none is 0.
    ''' </summary>
    Public Enum EnumSearchType
        PaperSearch = 1
        PaperSearch0
        PaperSearch1
        PaperSearch2
        PaperSearch3
        PaperSearch4
        PaperSearch5
        PaperSearch6
        PaperSearch7
        PaperSearch8
        PaperSearch9
        PaperSearch10
        PaperSearch11
        ItemSearch
        ItemSearch0
        ItemSearch1
        ItemSearch2
        ItemSearch3
        ItemSearch4
        ItemSearch5
        ItemSearch6
        ItemSearch7
        ItemSearchMID3
        CustItemSearch
        CustItemSearch0
        CustItemSearch1
        CustItemSearch2
        CustItemSearch3
        CustItemSearch4
        CustItemSearch5
        CustItemSearch6
        CustItemSearch7
        CustItemSearch8
        CustItemSearch9
        CustItemSearch10
        CustProfileSearch
        SuppProfileSearch
        SuppProfileSearch1
        MaterialSearch
        SISearch
        GetPrintNameByPrintNum
        PackingListFileGetOne
        GetSuppProfileNameByCode
        SuppProfileGetOne
        DeliveryCompany
        Basic
        CustBack
        CustBack2
    End Enum

    ''' <summary>
    ''' Only imported by the controls.
    ''' </summary>
    Public Class Connection
    End Class
End Namespace
