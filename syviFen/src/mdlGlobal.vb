Module mdlGlobal
#Region "end of line"

    '***************************************************
    '| Structures                                      |
    '***************************************************
    '| Structures are namespace based and as such are  |
    '| the same throughout the application as long as  |
    '| they are in the "root" of the language NOT in  |
    '| a form.
    '***************************************************

#End Region

    Public Structure DECIMALS
        Dim hundreds As Short
        Dim tens As Short
        Dim ones As Short
    End Structure

    '***************************************************
    '| Function..: Get_Chars                           |
    '| Purpose...: This subroutine creates the DECIMAL |
    '|             class and populates the hundreds,   |
    '|             tens, and ones values.  The intended|
    '|             use is to take a integer value up   |
    '|             to 999 and return its numeric       |
    '|             components.  N.B. We could do the   |
    '|             separation using a class, but we    |
    '|             implemented simply to use on a per  |
    '|             by reference basis                  |
    '| Arguments.: iValue                              |
    '| Returns...:                                     |
    '| Written...: 3/14/2004 starting to consider us-  |
    '|             ing 3 components for numeric.  This |
    '|             class, we might generalize to the   |
    '|             nearest four powers of 10 for the   |
    '|             number, only declare those >0.      |
    '| Modification History                            |
    '| Date       Reason                               |
    '| 03/24/2007 Fix problem w/decimals.ones          |
    '|            calc.                                |
    '***************************************************
    Public Function Get_Chars(ByRef iValue As Integer) As DECIMALS
        Dim gc As New DECIMALS
        Dim h, t, o As Integer


        ' The digits are meant for 0 to 999. For 472, h = 4, t = (472 - 400) \ 10 = 7 and o = 2.
        ' For 1234, hundreds gets 12.
        h = iValue \ 100
        t = (iValue - (h * 100)) \ 10
        ' Both \ and Mod keep the sign of a negative input. For -47, h = 0, t = -4 and o = -7.
        o = iValue Mod 10


        ' With default overflow checking, h above 32767 (iValue of 3,276,800 or more) makes this
        ' conversion throw an OverflowException.
        gc.hundreds = CType(h, Short)
        gc.tens = CType(t, Short)
        gc.ones = CType(o, Short)

        Get_Chars = gc
    End Function
End Module
