Option Strict Off
Option Explicit On
Imports MathNet.Numerics.LinearAlgebra

''' <summary>
''' What the calculations share: the data a window shows, the Savitzky-Golay filter, and the
''' landing of a result in window 0.
''' </summary>
Partial Module Math_Defs

    ''' <summary>
    ''' The counts window views shows, indexed by channel: a zoomed window shows its source's data,
    ''' and min_y is added as the plot labels do.
    ''' </summary>
    Public Function Calc_Source(ByVal views As Byte) As Double()
        Dim src As Byte = views
        If child_property(views).Zoom_Idx < MAX_WIN_IDX Then src = child_property(views).Zoom_Idx
        Dim n As Integer = child_property(views).max_chan
        Dim y(n) As Double
        For i As Integer = child_property(views).min_chan To n
            y(i) = raw_data(src)(i) + child_property(views).min_y
        Next
        Return y
    End Function

    ''' <summary>
    ''' Least-squares polynomial of the given order through left + right + 1 points around each
    ''' channel of Minch..Maxch, giving its deriv-th derivative there. Near the ends the window is
    ''' shifted inside the data, so a polynomial of that order is reproduced everywhere.
    ''' </summary>
    Public Function SG_Filter(ByVal y() As Double, ByVal Minch As Integer, ByVal Maxch As Integer, _
                              ByVal left As Integer, ByVal right As Integer, ByVal order As Integer, _
                              ByVal deriv As Integer) As Double()
        Dim npts As Integer = left + right + 1
        Dim res(Maxch) As Double
        Dim coef(npts - 1)() As Double
        Dim fact As Double = 1
        For k As Integer = 2 To deriv
            fact *= k
        Next
        For i As Integer = Minch To Maxch
            Dim start As Integer = Math.Max(Minch, Math.Min(i - left, Maxch - npts + 1))
            Dim offs As Integer = i - start
            If coef(offs) Is Nothing Then
                ' In units of npts channels, so that high orders stay well conditioned.
                Dim a = Matrix(Of Double).Build.Dense(npts, order + 1, Function(r, c) ((r - offs) / npts) ^ c)
                coef(offs) = a.PseudoInverse().Row(deriv).Multiply(fact / npts ^ deriv).ToArray()
            End If
            Dim sum As Double = 0
            For j As Integer = 0 To npts - 1
                sum += coef(offs)(j) * y(start + j)
            Next
            res(i) = sum
        Next
        Return res
    End Function

    ''' <summary>
    ''' Puts res(Minch..Maxch) into window 0 the way the plots read it: counts are whole numbers
    ''' stored above min_y, which is the minimum when that is negative and 0 otherwise.
    ''' </summary>
    Public Sub Calc_Store(ByVal res() As Double, ByVal Minch As Integer, ByVal Maxch As Integer)
        Dim data(Maxch) As Integer
        Dim mn As Double = 0, mx As Double = 0, sum As Double = 0
        For i As Integer = Minch To Maxch
            mn = Math.Min(mn, Math.Round(res(i)))
        Next
        For i As Integer = Minch To Maxch
            data(i) = CInt(Math.Round(res(i)) - mn)
            mx = Math.Max(mx, data(i))
            sum += data(i) + mn
        Next
        raw_data(0) = data
        With child_property(0)
            .min_chan = Minch
            .max_chan = Maxch
            .min_y = mn
            .max_y = mx
            .sum_cts = sum
        End With
    End Sub

    ''' <summary>
    ''' Opens the result in window 0 as a calculation of window views with the CALC_ code mode,
    ''' and records it in Calc_Table.
    ''' </summary>
    Public Sub Calc_Show(ByVal views As Byte, ByVal mode As Byte)
        Dim typ As Byte = child_property(views).data_typ
        Dim poz As Integer = InStr(1, child_property(views).title, ":", CompareMethod.Binary) + 1

        child_property(0).title = "Calculated Data:" & Mid$(child_property(views).title, poz)
        child_property(0).Dyn_Flg = False
        ReDim child_property(0).clr_data(child_property(0).max_chan - child_property(0).min_chan + 1)
        child_property(0).calc_mode = mode
        Calc_Counter += CByte(1)
        If Calc_Counter < 32 Then
            Calc_Table(Calc_Counter) = mode
        Else : Calc_Counter -= CByte(1)
        End If
        Child_Init(0)
        child_property(0).data_typ = typ
        If (typ Mod 2) = 1 Then
            child_property(0).lo_limit = child_property(views).lo_limit
            child_property(0).up_limit = child_property(views).up_limit
        End If
    End Sub

End Module
