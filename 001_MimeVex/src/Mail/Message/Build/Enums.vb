Namespace Mail.Message.Build

    ''' <summary>Values equal those of Message.RecipientType.</summary>
    Public Enum AddresseeType
        [To] = 0
        CC = 1
        BCC = 2
    End Enum

    Public Enum BodyPartFormat
        Plain = 0
        HTML = 1
        Enriched = 2
        XML = 3
    End Enum

    ''' <summary>Numbers equal those of AttachmentEncoding.</summary>
    Public Enum BodyPartEncoding
        QuotedPrintable = 0
        Base64 = 1
    End Enum

    Public Enum AttachmentEncoding
        QuotedPrintable = 0
        Base64 = 1
    End Enum

    ''' <summary>Where a part's content comes from and how it is placed.</summary>
    <Flags()> Friend Enum MimePartOptions
        None = 0
        FlagFile = 1
        Filename = FlagFile
        FlagStream = 2
        Stream = FlagStream
        FlagCID = 4
        FlagAttachment = 8
        FlagInline = 16
    End Enum

    <Flags()> Public Enum OptionFlags
        None = 0
        ''' <summary>No AUTH= parameter on MAIL FROM after a login.</summary>
        NoAuthInFrom = 1
    End Enum

    <Flags()> Public Enum ImportBodyFlags
        None = 0
        ''' <summary>Images on local paths become inline parts referred to by Content-ID.</summary>
        EmbedImages = 1
    End Enum

    Public Enum ImportErrors
        GetResponse = 0
        ReadingStream = 1
        ParsingHTML = 2
    End Enum
End Namespace
