' Stand-in for the maker's library Meldarel2Demo, which can't be had: the device model codes
' that the units report (ZALROVIONet receivers and senders, read through the device library)
' and that mdlOEM turns into model names. The real numbers are not known; these are distinct
' codes in the order the program lists them. See README.
Namespace Meldarel2Demo

    Public Enum DeviceModel As Byte
        sppa = 1
        spem = 2
        sc860 = 3
        sbe1p = 4
        sbf512 = 5
        spef512 = 6
        sppap = 7
        skevar = 8
        sbf1gx2 = 9
        sc860sa = 10
        sc860p = 11
        sa8120 = 12
        sa8250 = 13
        sa8250p = 14
        sa8121ax = 15
        sa8125ax = 16
        sa8125axp = 17
        sa8450ax = 18
        sa8450axp = 19
        sa8450x = 20
        sa8450xp = 21
    End Enum

End Namespace
