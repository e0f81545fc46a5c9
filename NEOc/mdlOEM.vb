' Holds the branding text, images and device model names the application displays, all taken from
' one resource class when the module's fields are initialized. It converts between three forms of
' a model: a one-byte device model code, an inner model name and a screen model name. The code
' maps to an inner name, inner names map to screen names and back, and a separate check tells
' whether an inner name belongs to the plus family. Each screen-name field starts equal to its
' inner-name field, so until something reassigns one, the two name lookups return the same text
' they were given. A trailing suffix character is stripped before any name is matched.
Imports NEOc.My.Resources
Module mdlOEM

    '=============================

    ' Local constants

    '=============================

    ' OEM configuration locations

    Friend Const OEN_DATA_FOLDER As String = "CFG\"

    ''' <summary>
    ''' The folder constant ends with a backslash so each file path is a plain concatenation. All of
    ''' these paths are relative and carry no drive or root.
    ''' </summary>
    Friend Const OEM_DATA_FILE As String = OEN_DATA_FOLDER & "vasc.cfg"

    Friend Const OEM_COMPANY_ICON_FILE As String = OEN_DATA_FOLDER & "company_icon.ico"

    Friend Const OEM_WINDOW_ICON_FILE As String = OEN_DATA_FOLDER & "window_icon.png"

    Friend Const OEM_COMPANY_LOGO_FILE As String = OEN_DATA_FOLDER & "company_logo.png"

    Friend Const OEM_PRODUCT_LOGO_FILE As String = OEN_DATA_FOLDER & "product_logo.png"

    Friend Const OEM_PRODUCT2_LOGO_FILE As String = OEN_DATA_FOLDER & "product2_logo.png"

    ' Constants for reading from OEM data file

    Friend Const MAX_STR_SCREEN_SYS_LENGTH As Integer = 16

    Friend Const MAX_STR_COMPANY_LENGTH As Integer = 64

    Friend Const MAX_STR_COMPANY_EMAIL_LENGTH As Integer = 254

    Friend Const MAX_STR_COMPANY_WEB_LENGTH As Integer = 2048

    Friend Const MAX_COMMON_FILE_EXTENSION_LENGTH As Integer = 5

    Friend Const MAX_PRODUCT_NAME_LENGTH As Integer = 16

    ' The device model will be suffixed with a global char meaning something unique

    ' ( example : the system was restored due to a missing flash memory that contained configuration data )

    Public Const DEVICE_MODEL_AUTH_SUFFIX_CHAR As Char = "*"c


    '=============================

    ' Global constants

    '=============================

    Public Const IS_OEM_APP As Boolean = False

    '=============================

    ' Internal variables

    '=============================

    Public STR_COMPANY_NAME As Object = My.Resources.MELDAREL.COMPANY_NAME

    ''' <summary>
    ''' Many of these fields are typed Object even though they hold resource strings, so comparisons
    ''' and concatenations that use them are resolved at run time rather than checked at compile
    ''' time.
    ''' </summary>
    Public STR_COMPANY_COPYRIGHT As Object = My.Resources.MELDAREL.COPYRIGHT

    Public STR_COMPANY_ADDR1 As Object = My.Resources.MELDAREL.COMPANY_ADDRESS1

    Public STR_COMPANY_ADDR2 As Object = My.Resources.MELDAREL.COMPANY_ADDRESS2

    Public STR_COMPANY_ADDR3 As Object = My.Resources.MELDAREL.COMPANY_ADDRESS3

    Public STR_COMPANY_ADDR4 As Object = My.Resources.MELDAREL.COMPANY_ADDRESS4

    Public STR_COMPANY_EMAIL As Object = My.Resources.MELDAREL.COMPANY_EMAIL

    Public STR_COMPANY_FAX As Object = My.Resources.MELDAREL.COMPANY_FAX

    Public STR_COMPANY_TEL As Object = My.Resources.MELDAREL.COMPANY_TEL

    Public STR_COMPANY_WEB As Object = My.Resources.MELDAREL.COMPANY_WEB

    Public STR_APP_NAME As Object = My.Resources.MELDAREL.APP_NAME

    Public STR_APP_NAME_SHORT As Object = My.Resources.MELDAREL.APP_NAME_SHORT

    Public STR_SYS_MIC_PA As Object = My.Resources.MELDAREL.SYS_MIC_PA
    Public STR_SYS_MIC_PA_PLUS As Object = My.Resources.MELDAREL.SYS_MIC_PA_PLUS
    Public STR_SYS_MIC_E As Object = My.Resources.MELDAREL.SYS_MIC_E
    ''' <summary>
    ''' This field and the next read the same resource, so they hold equal text. In the lookups
    ''' below, the STANDALONE branch is tested first and matches that text. The code-to-name
    ''' function also returns the same text for both sc860 and sc860sa.
    ''' </summary>
    Public STR_SYS_CTRL_8060_STANDALONE As String = My.Resources.MELDAREL.SYS_CTRL_8060
    Public STR_SYS_CTRL_8060 As String = My.Resources.MELDAREL.SYS_CTRL_8060
    Public STR_SYS_CTRL_8060_PLUS As String = My.Resources.MELDAREL.SYS_CTRL_8060_PLUS
    Public STR_SYS_EXT_8120 As String = My.Resources.MELDAREL.SYS_EX_8120
    Public STR_SYS_EXT_8250 As String = My.Resources.MELDAREL.SYS_EX_8250
    ''' <summary>
    ''' As with the 8060 pair, STR_SYS_EXT_4250_L and STR_SYS_EXT_4250 read the same resource and
    ''' hold equal text, while the 4500 pair reads two different resources.
    ''' </summary>
    Public STR_SYS_EXT_4250_L As String = My.Resources.MELDAREL.SYS_EX_4250
    Public STR_SYS_EXT_4250 As String = My.Resources.MELDAREL.SYS_EX_4250
    Public STR_SYS_EXT_4500_L As String = My.Resources.MELDAREL.SYS_EX_4500L
    Public STR_SYS_EXT_4500 As String = My.Resources.MELDAREL.SYS_EX_4500
    Public STR_SYS_EXT_4250_PLUS As String = My.Resources.MELDAREL.SYS_EX_4250_PLUS
    Public STR_SYS_EXT_4500_PLUS As String = My.Resources.MELDAREL.SYS_EX_4500_PLUS
    Public STR_SYS_EXT_4500_L_PLUS As String = My.Resources.MELDAREL.SYS_EX_4500L_PLUS
    Public STR_SYS_EXT_8250_PLUS As String = My.Resources.MELDAREL.SYS_EX_8250_PLUS
    Public STR_SYS_ONE As String = My.Resources.MELDAREL.SYS_ONE
    Public STR_SYS_NEXO As String = My.Resources.MELDAREL.SYS_NEXO
    Public STR_SYS_NEXOv2 As String = My.Resources.MELDAREL.SYS_NEXOv2
    Public STR_SYS_MIPAUD As String = My.Resources.MELDAREL.SYS_MIPAUD
    Public STR_SYS_VAP1DE As String = My.Resources.MELDAREL.SYS_MIC_E_DE
    Public STR_SYS_VAP1FES As String = My.Resources.MELDAREL.SYS_MIC_E_FES
    Public STR_SYS_VCC As String = My.Resources.MELDAREL.SYS_VCC
    ''' <summary>
    ''' A plain literal rather than a resource; both name lookups return it when no branch matches.
    ''' </summary>
    Public STR_SYS_UNKNOWN As Object = "UNKNOWN"

    Public APP_COMMON_DOC_FOLDER As Object = My.Resources.MELDAREL.COMMON_DOC_FOLDER

    Public APP_COMMON_FILE_EXTENSION As Object = My.Resources.MELDAREL.COMMON_FILE_EXTENSION

    ''' <summary>
    ''' Each image field keeps the one object read at initialization, so every consumer of a field
    ''' shares that instance.
    ''' </summary>
    Public IMG_APP_ICON As Icon = My.Resources.MELDAREL.COMPANY_ICON

    Public IMG_WINDOW_ICON As Image = My.Resources.MELDAREL.WINDOW_ICON

    Public IMG_PRODUCT_LOGO As Image = My.Resources.MELDAREL.PRODUCT_LOGO

    Public IMG_PRODUCT2_LOGO As Image = My.Resources.MELDAREL.PRODUCT2_LOGO

    Public IMG_COMPANY_LOGO As Image = My.Resources.MELDAREL.COMPANY_LOGO

    Public BOOL_SHOW_CLOUD_LOGO As Object = True

    ''' <summary>
    ''' Module fields initialize in the order they are written, so these screen fields read
    ''' STR_SYS_* values already set above; placing this block before them would leave each screen
    ''' field Nothing. Because they are Public and mutable, they let a displayed name differ from
    ''' the inner name without changing the inner values used for matching.
    ''' </summary>
    Public STR_SCREEN_SYS_MIC_PA As Object = STR_SYS_MIC_PA
    Public STR_SCREEN_SYS_MIC_PA_PLUS As Object = STR_SYS_MIC_PA_PLUS
    Public STR_SCREEN_SYS_MIC_E As Object = STR_SYS_MIC_E
    ''' <summary>
    ''' Initialized from STR_SYS_CTRL_8060 rather than the STANDALONE field; both hold the same
    ''' resource text, so the value is the same either way.
    ''' </summary>
    Public STR_SCREEN_SYS_CTRL_8060_STANDALONE As Object = STR_SYS_CTRL_8060
    Public STR_SCREEN_SYS_CTRL_8060 As Object = STR_SYS_CTRL_8060
    Public STR_SCREEN_SYS_CTRL_8060_PLUS As Object = STR_SYS_CTRL_8060_PLUS
    Public STR_SCREEN_SYS_EXT_8120 As Object = STR_SYS_EXT_8120
    Public STR_SCREEN_SYS_EXT_8250 As Object = STR_SYS_EXT_8250
    Public STR_SCREEN_SYS_EXT_4250_L As Object = STR_SYS_EXT_4250_L
    Public STR_SCREEN_SYS_EXT_4250 As Object = STR_SYS_EXT_4250
    Public STR_SCREEN_SYS_EXT_4500_L As Object = STR_SYS_EXT_4500_L
    Public STR_SCREEN_SYS_EXT_4500 As Object = STR_SYS_EXT_4500
    Public STR_SCREEN_SYS_VCC As Object = STR_SYS_VCC
    Public STR_SCREEN_SYS_ONE As Object = STR_SYS_ONE
    Public STR_SCREEN_SYS_NEXO As Object = STR_SYS_NEXO
    Public STR_SCREEN_SYS_NEXOv2 As Object = STR_SYS_NEXOv2
    Public STR_SCREEN_SYS_MIPAUD As Object = STR_SYS_MIPAUD
    Public STR_SCREEN_SYS_VAP1FES As Object = STR_SYS_VAP1FES
    Public STR_SCREEN_SYS_EXT_4250_PLUS As Object = STR_SYS_EXT_4250_PLUS
    Public STR_SCREEN_SYS_EXT_4500_PLUS As Object = STR_SYS_EXT_4500_PLUS
    Public STR_SCREEN_SYS_EXT_4500_L_PLUS As Object = STR_SYS_EXT_4500_L_PLUS
    Public STR_SCREEN_SYS_EXT_8250_PLUS As Object = STR_SYS_EXT_8250_PLUS


    '=============================

    ' Local functions

    '=============================
    Friend Sub pProcessOEMdataFiles()

        ' This sub is designed to be used via InstallShield in case of need to provide openbuyout functionality

    End Sub


    '=============================

    ' Global functions

    '=============================
    Friend Function fbGetModelIsNeoPlus(ByVal innerModel As String) As Boolean

        Dim boolModelIsNeoPlus As Boolean = False

        ' TrimEnd removes every trailing suffix character, not just one: for "X**" the compared
        ' text is "X". A Nothing argument throws NullReferenceException here.
        Dim sTemp As String = innerModel.TrimEnd(DEVICE_MODEL_AUTH_SUFFIX_CHAR)

        ' Nine values count as plus: five inner-name fields and four discriminator resources,
        ' which have no module field and are read from the resource class on each call. Any other
        ' name, including STR_SYS_MIC_PA_PLUS, falls through and leaves the result False.
        If sTemp = STR_SYS_CTRL_8060_PLUS Then

            boolModelIsNeoPlus = True

        ElseIf sTemp = STR_SYS_EXT_8250_PLUS Then

            boolModelIsNeoPlus = True

        ElseIf sTemp = STR_SYS_EXT_4250_PLUS Then

            boolModelIsNeoPlus = True

        ElseIf sTemp = STR_SYS_EXT_4500_L_PLUS Then

            boolModelIsNeoPlus = True

        ElseIf sTemp = STR_SYS_EXT_4500_PLUS Then

            boolModelIsNeoPlus = True

        ElseIf sTemp = My.Resources.MELDAREL.SYS_EX_4500_PLUS_DISC Then

            boolModelIsNeoPlus = True

        ElseIf sTemp = My.Resources.MELDAREL.SYS_EX_4500L_PLUS_DISC Then

            boolModelIsNeoPlus = True

        ElseIf sTemp = My.Resources.MELDAREL.SYS_EX_4250_PLUS_DISC Then

            boolModelIsNeoPlus = True

        ElseIf sTemp = My.Resources.MELDAREL.SYS_EX_8250_PLUS_DISC Then

            boolModelIsNeoPlus = True

        End If

        Return boolModelIsNeoPlus

    End Function

    Friend Function fsGetScreenModelNamesFromInnerModelNames(ByVal innerModel As String) As String

        ' Assigning the function name sets the return value without leaving, so an input that
        ' matches no branch still returns STR_SYS_UNKNOWN.
        fsGetScreenModelNamesFromInnerModelNames = STR_SYS_UNKNOWN

        ' The suffix is noted before trimming so it can be put back on the screen name at the end.
        Dim bHasPostfixChar As Boolean = innerModel.EndsWith(DEVICE_MODEL_AUTH_SUFFIX_CHAR)
        Dim sTemp As String = innerModel.TrimEnd(DEVICE_MODEL_AUTH_SUFFIX_CHAR)

        ' Micro controller options

        If sTemp = STR_SYS_MIC_PA Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_MIC_PA


        ElseIf sTemp = STR_SYS_MIC_PA_PLUS Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_MIC_PA_PLUS


        ElseIf sTemp = STR_SYS_MIC_E Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_MIC_E

        ElseIf sTemp = STR_SYS_CTRL_8060_STANDALONE Then

            ' The first match wins. STR_SYS_CTRL_8060_STANDALONE and STR_SYS_CTRL_8060 hold the
            ' same text, so while they stay equal this branch takes every 8060 name and the next
            ' branch is reached by no input. Both screen fields start with the same text, so the
            ' output is unaffected unless one of them is reassigned.
            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_CTRL_8060_STANDALONE


        ElseIf sTemp = STR_SYS_CTRL_8060 Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_CTRL_8060

        ElseIf sTemp = STR_SYS_CTRL_8060_PLUS Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_CTRL_8060_PLUS


        ElseIf sTemp = STR_SYS_EXT_8120 Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_8120

        ElseIf sTemp = STR_SYS_EXT_8250 Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_8250


        ElseIf sTemp = STR_SYS_EXT_8250_PLUS Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_8250_PLUS


        ElseIf sTemp = STR_SYS_EXT_4250_L Then

            ' The same first-match effect applies here: the 4250_L and 4250 inner fields hold
            ' equal text, so this branch answers for both while they stay equal.
            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_4250_L

        ElseIf sTemp = STR_SYS_EXT_4250 Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_4250

        ElseIf sTemp = STR_SYS_EXT_4250_PLUS Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_4250_PLUS


        ElseIf sTemp = STR_SYS_EXT_4500_L Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_4500_L

        ElseIf sTemp = STR_SYS_EXT_4500_L_PLUS Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_4500_L_PLUS


        ElseIf sTemp = STR_SYS_EXT_4500 Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_4500

        ElseIf sTemp = STR_SYS_EXT_4500_PLUS Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_4500_PLUS

        ElseIf sTemp = STR_SYS_VCC Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_VCC


        ElseIf sTemp = STR_SYS_VAP1FES Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_VAP1FES

        ElseIf sTemp = STR_SYS_VAP1DE Then

            ' This mapping is one-way. The reverse lookup turns the VAP1FES screen name back into
            ' STR_SYS_VAP1FES, so an inner name of STR_SYS_VAP1DE does not survive a round trip.
            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_VAP1FES 'Same model with or without discriminator

        ElseIf sTemp = STR_SYS_NEXO Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_NEXO

        ElseIf sTemp = STR_SYS_NEXOv2 Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_NEXOv2


        ElseIf sTemp = STR_SYS_MIPAUD Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_MIPAUD


        ElseIf sTemp = STR_SYS_ONE Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_ONE

        ElseIf sTemp = My.Resources.MELDAREL.SYS_EX_4500_PLUS_DISC Then

            ' The four discriminator inner names reuse the plus screen names, so the screen form
            ' cannot tell them apart. Converting back yields the plus inner name without the
            ' discriminator.
            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_4500_PLUS

        ElseIf sTemp = My.Resources.MELDAREL.SYS_EX_4500L_PLUS_DISC Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_4500_L_PLUS

        ElseIf sTemp = My.Resources.MELDAREL.SYS_EX_4250_PLUS_DISC Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_4250_PLUS

        ElseIf sTemp = My.Resources.MELDAREL.SYS_EX_8250_PLUS_DISC Then

            fsGetScreenModelNamesFromInnerModelNames = STR_SCREEN_SYS_EXT_8250_PLUS

        End If

        ' At most one suffix character is put back, even for unmatched input. A known inner name
        ' followed by "**" gives its screen name plus one "*", and an unknown "Z*" gives
        ' "UNKNOWN*".
        If bHasPostfixChar Then

            fsGetScreenModelNamesFromInnerModelNames += DEVICE_MODEL_AUTH_SUFFIX_CHAR

        End If

    End Function

    Friend Function fsGetInnerModelNamesFromScreenModelNames(ByVal screenModel As String) As String

        ' Unmatched screen names return STR_SYS_UNKNOWN, through the same assign-then-fall-through
        ' pattern as the forward lookup.
        fsGetInnerModelNamesFromScreenModelNames = STR_SYS_UNKNOWN

        ' Trailing suffix characters are stripped and, unlike in the forward lookup, never
        ' restored, so a suffixed screen name returns the bare inner name. The comparisons below
        ' are against Object fields and are resolved at run time.
        Dim sTemp As String = screenModel.TrimEnd(DEVICE_MODEL_AUTH_SUFFIX_CHAR)

        ' Micro controller options

        If sTemp = STR_SCREEN_SYS_MIC_PA Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_MIC_PA


        ElseIf sTemp = STR_SCREEN_SYS_MIC_PA_PLUS Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_MIC_PA_PLUS

        ElseIf sTemp = STR_SCREEN_SYS_MIC_E Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_MIC_E

        ElseIf sTemp = STR_SCREEN_SYS_CTRL_8060_STANDALONE Then

            ' Because the two 8060 screen fields hold equal text while unchanged, this branch
            ' answers for both. It returns the STANDALONE inner field, whose text equals
            ' STR_SYS_CTRL_8060.
            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_CTRL_8060_STANDALONE


        ElseIf sTemp = STR_SCREEN_SYS_CTRL_8060 Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_CTRL_8060

        ElseIf sTemp = STR_SCREEN_SYS_CTRL_8060_PLUS Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_CTRL_8060_PLUS


        ElseIf sTemp = STR_SCREEN_SYS_EXT_8120 Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_EXT_8120

        ElseIf sTemp = STR_SCREEN_SYS_EXT_8250 Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_EXT_8250

        ElseIf sTemp = STR_SCREEN_SYS_EXT_8250_PLUS Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_EXT_8250_PLUS


        ElseIf sTemp = STR_SCREEN_SYS_EXT_4250_L Then

            ' The 4250_L branch likewise answers for both 4250 screen names while they hold equal
            ' text, and returns an inner value equal to STR_SYS_EXT_4250.
            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_EXT_4250_L

        ElseIf sTemp = STR_SCREEN_SYS_EXT_4250 Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_EXT_4250

        ElseIf sTemp = STR_SCREEN_SYS_EXT_4250_PLUS Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_EXT_4250_PLUS


        ElseIf sTemp = STR_SCREEN_SYS_EXT_4500_L Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_EXT_4500_L

        ElseIf sTemp = STR_SCREEN_SYS_EXT_4500_L_PLUS Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_EXT_4500_L_PLUS


        ElseIf sTemp = STR_SCREEN_SYS_EXT_4500 Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_EXT_4500

        ElseIf sTemp = STR_SCREEN_SYS_EXT_4500_PLUS Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_EXT_4500_PLUS


        ElseIf sTemp = STR_SCREEN_SYS_VCC Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_VCC

        ElseIf sTemp = STR_SCREEN_SYS_ONE Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_ONE


        ElseIf sTemp = STR_SCREEN_SYS_NEXO Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_NEXO

        ElseIf sTemp = STR_SCREEN_SYS_NEXOv2 Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_NEXOv2

        ElseIf sTemp = STR_SCREEN_SYS_MIPAUD Then

            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_MIPAUD


        ElseIf sTemp = STR_SCREEN_SYS_VAP1FES Then

            ' No branch returns a discriminator inner name or STR_SYS_VAP1DE. Their shared screen
            ' names come back as the plus inner names or as STR_SYS_VAP1FES.
            fsGetInnerModelNamesFromScreenModelNames = STR_SYS_VAP1FES


        End If

    End Function
    ''' <summary>
    ''' Maps a one-byte device model code to an inner model name by matching it against the enum
    ''' members. The result is an inner name, not a screen name, so displaying it means passing it
    ''' through fsGetScreenModelNamesFromInnerModelNames. This function never adds a suffix
    ''' character.
    ''' </summary>
    Public Function foGetInnerModelNamedFromMeldarelDeviceModelCode(ByVal deviceModelCode As Byte) As String

        Dim model As String

        Select Case deviceModelCode

                ' Microcontroller options

            Case Meldarel2Demo.DeviceModel.sppa

                model = STR_SYS_MIC_PA

            Case Meldarel2Demo.DeviceModel.spem

                model = STR_SYS_MIC_E

            Case Meldarel2Demo.DeviceModel.sc860

                model = STR_SYS_CTRL_8060

            Case Meldarel2Demo.DeviceModel.sbe1p

                model = STR_SYS_ONE

            Case Meldarel2Demo.DeviceModel.sbf512

                model = STR_SYS_NEXO

            Case Meldarel2Demo.DeviceModel.spef512

                model = STR_SYS_VAP1FES

            Case Meldarel2Demo.DeviceModel.sppap

                model = STR_SYS_MIC_PA_PLUS

            Case Meldarel2Demo.DeviceModel.skevar

                model = STR_SYS_MIPAUD

            Case Meldarel2Demo.DeviceModel.sbf1gx2

                model = STR_SYS_NEXOv2

            Case Meldarel2Demo.DeviceModel.sc860sa

                model = STR_SYS_CTRL_8060_STANDALONE

            Case Meldarel2Demo.DeviceModel.sc860p

                model = STR_SYS_CTRL_8060_PLUS

            Case Meldarel2Demo.DeviceModel.sa8120

                model = STR_SYS_EXT_8120

            Case Meldarel2Demo.DeviceModel.sa8250

                model = STR_SYS_EXT_8250

            Case Meldarel2Demo.DeviceModel.sa8250p

                model = STR_SYS_EXT_8250_PLUS

            ' sa8121ax and sa8125ax return fields read from the same resource, so the two codes
            ' produce equal text. The same holds for sc860 and sc860sa.
            Case Meldarel2Demo.DeviceModel.sa8121ax

                model = STR_SYS_EXT_4250_L

            Case Meldarel2Demo.DeviceModel.sa8125ax

                model = STR_SYS_EXT_4250

            Case Meldarel2Demo.DeviceModel.sa8125axp

                model = STR_SYS_EXT_4250_PLUS

            Case Meldarel2Demo.DeviceModel.sa8450ax

                model = STR_SYS_EXT_4500_L


            Case Meldarel2Demo.DeviceModel.sa8450axp

                model = STR_SYS_EXT_4500_L_PLUS

            Case Meldarel2Demo.DeviceModel.sa8450x

                model = STR_SYS_EXT_4500

            Case Meldarel2Demo.DeviceModel.sa8450xp

                model = STR_SYS_EXT_4500_PLUS

                ' Add new devices here
            Case Else

                ' An unlisted code returns the byte as decimal text, so code 200 gives "200" and
                ' never STR_SYS_UNKNOWN. Passed to fsGetScreenModelNamesFromInnerModelNames, that
                ' text becomes "UNKNOWN" unless it equals one of the inner names.
                model = deviceModelCode.ToString

        End Select

        Return model

    End Function

End Module
