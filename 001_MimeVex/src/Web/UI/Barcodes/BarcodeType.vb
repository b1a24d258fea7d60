Namespace Web.UI.Barcodes

#Region "Enums"

''' <summary>
''' Provides values to indicate what type of barcode to draw.
''' </summary>
''' <remarks>
''' Encoding checksum digits is done using rules published in the ANSI MH 10.2 Standard.
''' </remarks>
Public Enum BarcodeType
    ''' <summary>
    ''' Code 2 of 5 standard barcode with optional web UPC two- or five-digit add-on.
    ''' </summary>
    ''' <remarks>
    ''' Data format for this barcode type allows 0-9 characters.  The :, ; and + characters can be used
    ''' to prefix the two- or five-digit add-on.  For example "12345678990:12345" indicates a two-digit 
    ''' add-on.  "1234567890+12345" indicates a five-digit add-on.  If a five-digit add-on is used, 
    ''' encoding the add-on symbol is based on the values of the add-on value converted to an integer 
    ''' and taking that value modulo 10.
    ''' </remarks>
    C2OF5 = 7

    ''' <summary>
    ''' Codebar barcode.
    ''' </summary>
    ''' <remarks>
    ''' Valid chars include 0-9, plus  +, -, /, *, $, ., and : .  The four unique guard characters 
    ''' needed for this barcode type (A, B, C, and D) can be specified by using the ! and @ characters 
    ''' as prefixes.  "!A" specifies guard character A for the start, and "@A" represents the end 
    ''' guard character.  If no guard characters are given, the generator numbering scheme applies 
    ''' guard character 'A' to the start code and 'B' to the stop code.
    ''' <para>
    ''' The checksum base is 16 for this barcode type.
    ''' </para>
    ''' </remarks>
    CODABAR = 5

    ''' <summary>
    ''' Code 128 set A.
    ''' </summary>
    CODE128A = 23

    ''' <summary>
    ''' Code 128 set B.
    ''' </summary>
    CODE128B = 24

    ''' <summary>
    ''' Code 128 set C.
    ''' </summary>
    CODE128C = 25

    ''' <summary>
    ''' Code 39 barcode.
    ''' </summary>
    ''' <remarks>
    ''' Valid chars include A-Z, 0-9, plus #, $, %, '+', '-', '/', '.', '*', and ' '. 
    ''' The * is a special character used to mark the start and stop of the barcode, 
    ''' and is added automatically. Only upper case is supported. The checksum base is 43. 
    ''' The checksum is automatically generated and appended to the end of the data. 
    ''' </remarks>
    CODE39 = 6

    ''' <summary>
    ''' Code 39 barcode w/ no checksum digit.
    ''' </summary>
    ''' <remarks>
    ''' Valid chars include A-Z, 0-9, plus #, $, %, '+', '-', '/', '.', '*', and ' '. 
    ''' The * is a special character used to mark the start and stop of the barcode, 
    ''' and is added automatically. Only upper case is supported.  
    ''' </remarks>
    CODE39CHECK = 4

    ''' <summary>
    ''' Code 93 barcode.
    ''' </summary>
    ''' <remarks>
    ''' Valid chars include A-Z, 0-9, plus #, $, %, '+', '-', '/', '.', '*', and ' ', ':', ';', '!', '?'. 
    ''' The checksum base is 47. The checksums are automatically generated and appended to the end of 
    ''' the data.
    ''' </remarks>
    CODE93 = 21

    ''' <summary>
    ''' EAN 128 set A (code 128 enhanced).
    ''' </summary>
    EAN128A = 18

    ''' <summary>
    ''' EAN 128 set B (code 128 enhanced).
    ''' </summary>
    EAN128B = 19

    ''' <summary>
    ''' EAN 128 set C (code 128 enhanced).
    ''' </summary>
    EAN128C = 20

    ''' <summary>
    ''' EAN-13 barcode.  
    ''' </summary>
    ''' <remarks>
    ''' Valid chars include the digits 0-9, and the :, ; or = prefix character can be used 
    ''' to specify any EAN 2 add-on.  The + prefix character can be used to specify any 
    ''' EAN 5 add-on.  Handling EAN add-ons:2 digit add-ons are checked against the sub 
    ''' type 15 defaults, and the 5 digit add-ons are checked against the default ordering 
    ''' defined for UPC sub type 18, 51 or 80.  If the sub-type is changed from the default 
    ''' to 17, then the defaults for the 2 digit add-ons change, and applications should 
    ''' pass that information from the Configure dialog box to the TECWBarCreate function. 
    ''' </remarks>
    EAN13 = 1

    ''' <summary>
    ''' EAN-13 barcode with EAN sub-type 2 two- or five-digit add-on.
    ''' </summary>
    EAN13_2 = 10

    ''' <summary>
    ''' EAN-13 barcode with EAN sub-type 5 two- or five-digit add-on.
    ''' </summary>
    EAN13_5 = 11

    ''' <summary>
    ''' EAN-8 bacode.
    ''' </summary>
    ''' <remarks>
    ''' Valid chars include the digits 0-9, and the :, ; or = prefix character can be used 
    ''' to specify any EAN 2 add-on.  The + prefix character can be used to specify any 
    ''' EAN 5 add-on.  Handling EAN add-ons:2 digit add-ons are checked against the sub 
    ''' type 15 defaults, and the 5 digit add-ons are checked against the default ordering 
    ''' defined for UPC sub type 18, 51 or 80.  If the sub-type is changed from the default 
    ''' to 17, then the defaults for the 2 digit add-ons change, and applications should 
    ''' pass that information from the Configure dialog box to the TECWBarCreate function. 
    ''' </remarks>
    EAN8 = 2

    ''' <summary>
    ''' EAN-8 bacode with EAN sub-type 2 two- or five-digit add-on.
    ''' </summary>
    EAN8_2 = 12

    ''' <summary>
    ''' EAN-8 bacode with EAN sub-type 5 two- or five-digit add-on.
    ''' </summary>
    EAN8_5 = 13

    ''' <summary>
    ''' Interleaved 2 of 5 barcode.
    ''' </summary>
    ''' <remarks>
    ''' Data format for this barcode type allows 0-9 characters. Checksums are automatically 
    ''' generated and appended to the end of the data.Valid chars include the digits 0-9. 
    ''' If an odd number of characters are present, a leading 0 is added to the barcode.
    ''' </remarks>
    INTERLEAVED2OF5 = 8

    ''' <summary>
    ''' MSI Plessey barcode w/o checksum digit.
    ''' </summary>
    ''' <remarks>
    ''' Valid chars include the digits 0-9.  The MSI Plessey barcode type has two check 
    ''' digit algorithms: IBM-10 and Modulo 11-10. To use these add a check 10 or 
    ''' check 1110 into the string that is passed to BarcodeType enumeration.
    ''' </remarks>
    MSIPLESSEY = 52

    ''' <summary>
    ''' MSI Plessey barcode with IBM-10 checksum digit.
    ''' </summary>
    ''' <remarks>
    ''' Valid chars include the digits 0-9.  The MSI Plessey barcode type has two check 
    ''' digit algorithms: IBM-10 and Modulo 11-10. To use these add a check 10 or 
    ''' check 1110 into the string that is passed to BarcodeType enumeration.
    ''' </remarks>
    MSIPLESSEYCHECK10 = 26

    ''' <summary>
    ''' MSI Plessey barcode with Modulo 11-10 checksum digit.
    ''' </summary>
    ''' <remarks>
    ''' Valid chars include the digits 0-9.  The MSI Plessey barcode type has two check 
    ''' digit algorithms: IBM-10 and Modulo 11-10. To use these add a check 10 or 
    ''' check 1110 into the string that is passed to BarcodeType enumeration.
    ''' </remarks>
    MSIPLESSEYCHECK1010 = 27

    ''' <summary>
    ''' MSI Plessey barcode with Modulo 11 checksum digit.
    ''' </summary>
    ''' <remarks>
    ''' Valid chars include the digits 0-9.  The MSI Plessey barcode type has two check 
    ''' digit algorithms: IBM-10 and Modulo 11-10. To use these add a check 10 or 
    ''' check 1110 into the string that is passed to BarcodeType enumeration.
    ''' </remarks>
    MSIPLESSEYCHECK11 = 28

    ''' <summary>
    ''' MSI Plessey barcode with Modulo 11 - Modulo 10 checksum digits.
    ''' </summary>
    ''' <remarks>
    ''' Valid chars include the digits 0-9.  The MSI Plessey barcode type has two check 
    ''' digit algorithms: IBM-10 and Modulo 11-10. To use these add a check 10 or 
    ''' check 1110 into the string that is passed to BarcodeType enumeration.
    ''' </remarks>
    MSIPLESSEYCHECK1110 = 29

    ''' <summary>
    ''' Planet barcode.  Used in the USA by US Postal Service.
    ''' </summary>
    ''' <remarks>
    ''' Chars allowed include the digits 0-9.  The Postnet check digit is not considered part 
    ''' of the data.  The user must enter the correct check digit. For data that needs to be 
    ''' padded out, the formula used when the check digit is included in the data calculations 
    ''' is as follows: 100 - ( ( sum of integer values of digits ) modulo 10 ).
    ''' </remarks>
    PLANET = 46

    ''' <summary>
    ''' Postnet barcode.  Used in the USA by US Postal Service.
    ''' </summary>
    ''' <remarks>
    ''' Chars allowed include the digits 0-9, plus - (dash) and spaces.  The Postnet check 
    ''' digit is not considered part of the data.  The user must enter the correct check 
    ''' digit. For data that needs to be padded out, the formula used when the check digit 
    ''' is included in the data calculations is as follows: 10 - ( ( sum of integer values 
    ''' of digits ) modulo 10 ).
    ''' </remarks>
    POSTNET = 22

    ''' <summary>
    ''' RoyalMail barcode.  Used in the UK.
    ''' </summary>
    ''' <remarks>
    ''' Barcodes are picked up from an ASCII character.  For example:
    ''' <code>
    ''' Chr(123) is ABC123 and barcodes would be as follows: 
    ''' Encode 1: ABC123  
    ''' Encode 2: ; 123
    ''' </code>
    ''' The default check digit is 0.
    ''' </remarks>
    ROYALMAIL = 31

    ''' <summary>
    ''' UCC A/EAN13 barcode.
    ''' </summary>
    ''' <remarks>
    ''' Valid chars include the digits 0-9, and the :, ; or = prefix character can be used 
    ''' to specify any EAN 2 add-on.  The + prefix character can be used to specify any 
    ''' EAN 5 add-on.  Handling EAN add-ons:2 digit add-ons are checked against the sub 
    ''' type 15 defaults, and the 5 digit add-ons are checked against the default ordering 
    ''' defined for UPC sub type 18, 51 or 80.  If the sub-type is changed from the default 
    ''' to 17, then the defaults for the 2 digit add-ons change, and applications should 
    ''' pass that information from the Configure dialog box to the TECWBarCreate function. 
    ''' <para>
    ''' Handling UPC add-ons:  if the text the user entered is longer than 12 (for UPC A) 
    ''' digits then all characters after the 12th digit are considered an add-on. Add-ons 
    ''' can be either 2 or 5 digits. If the add-on is longer than 5 digits, the only the 
    ''' previous 5 digits are used. 
    ''' </para>
    ''' <para>
    ''' Note:  an upc symbol encoder waits until the end of the symbol (no more digits are 
    ''' supplied) before it encodes the add-on.  If the add-on changes, the computations 
    ''' for parity types vary throughout the symbol.  If the add-on is less than 5 digits, 
    ''' the encoder waits for the data to change to closer match the add 5 or add 2 
    ''' encoding constraints.  If there are no add-on digits, the racket is shortened by 
    ''' 6 modules, as per UPC rules.  
    ''' </para>
    ''' <para>
    ''' To create an add 5 symbol, use the + prefix.  To create an add 2 symbol, use the 
    ''' ; or : prefix.  If the user is interactive and enters more digits, the encoder 
    ''' retains the prefix and changes the add-on digits.  
    ''' </para>
    ''' </remarks>
    UPCA = 3

    ''' <summary>
    ''' UPCA barcode requiring two-digit numeric supplement.
    ''' </summary>
    UPCA_2 = 14

    ''' <summary>
    ''' UPCA barcode requiring five-digit numeric supplement.
    ''' </summary>
    UPCA_5 = 15

    ''' <summary>
    ''' Valid chars include the digits 0-9, and the :, ; or = prefix character can be used 
    ''' to specify any EAN 2 add-on.  The + prefix character can be used to specify any 
    ''' EAN 5 add-on.  Handling EAN add-ons:2 digit add-ons are checked against the sub 
    ''' type 15 defaults, and the 5 digit add-ons are checked against the default ordering 
    ''' defined for UPC sub type 18, 51 or 80.  If the sub-type is changed from the default 
    ''' to 17, then the defaults for the 2 digit add-ons change, and applications should 
    ''' pass that information from the Configure dialog box to the TECWBarCreate function. 
    ''' <para>
    ''' Handling UPC add-ons:  if the text the user entered is longer than 7 (for UPC E) 
    ''' digits then all characters after the 7th digit are considered an add-on. Add-ons 
    ''' can be either 2 or 5 digits. If the add-on is longer than 5 digits, the only the 
    ''' previous 5 digits are used.  
    ''' </para>
    ''' <para>
    ''' Note: an upc symbol encoder waits until the end of the symbol (no more digits are 
    ''' supplied) before it encodes the add-on.  If the add-on changes, the computations 
    ''' for parity types vary throughout the symbol.  If the add-on is less than 5 digits, 
    ''' the encoder waits for the data to change to closer match the add 5 or add 2 
    ''' encoding constraints.  If there are no add-on digits, the racket is shortened by 
    ''' 6 modules, as per UPC rules.  
    ''' </para>
    ''' <para>
    ''' To create an add 5 symbol, use the + prefix.  To create an add 2 symbol, use the 
    ''' ; or : prefix.  If the user is interactive and enters more digits, the encoder 
    ''' retains the prefix and changes the add-on digits.  
    ''' </para>
    ''' </remarks>
    UPCE = 9

    ''' <summary>
    ''' UPCE barcode requiring two-digit numeric supplement.
    ''' </summary>
    UPCE_2 = 16

    ''' <summary>
    ''' UPCE barcode requiring five-digit numeric supplement.
    ''' </summary>
    UPCE_5 = 17
End Enum

#End Region

End Namespace
