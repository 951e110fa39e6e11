' Stand-in for the ERP host program's automation API (namespace BpNT), which is not to be had
' here: the enumerations the program uses. FieldType's member names are what the program's
' Select Case statements test through FieldType.ToString.ToUpper.
Namespace BpNT

    ''' <summary>Type of a table field.</summary>
    Public Enum FieldType
        AutoInc
        [Integer]
        Int64
        SmallInt
        [Byte]
        Bytes
        [Boolean]
        [Single]
        [Double]
        UnicodeString
        [String]
        [Date]
        DateTime
        Time
        Guid
        RefNr
        StringList
        ModifyLSN
        InsertLSN
        Info
        Html
        Bild
        Array
        Table
        Blob
        BlobTable
        FilterBits
    End Enum

    ''' <summary>Format of an image; an image object without an image reports -1.</summary>
    Public Enum ImageType
        imgBitmap = 0
        imgJPEG = 1
        imgPNG = 2
        imgIcon = 3
    End Enum

    ''' <summary>Kind of edit object a field hands out.</summary>
    Public Enum EditTyp
        FieldEditObjectImage = 1
    End Enum

    ''' <summary>Special objects of the application; both give the document component.</summary>
    Public Enum SpecialObjects
        SPObjDocCom2 = 1
        soDOCDISPLAY = 2
    End Enum

    ''' <summary>Declared by the program only; it has no members there.</summary>
    Public Interface IAutoStrings
    End Interface

End Namespace
