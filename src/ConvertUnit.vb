''' <summary>
''' Converts a value between two scales by multiplying or dividing by the same exLimit factor, so
''' the two methods undo each other when exLimit is nonzero.
''' </summary>
Public Class ConvertUnit
    Function VOL2LEL(ByVal vol As Single, ByVal exLimit As Single) As Single
        Return vol * exLimit
    End Function
    Function LEL2VOL(ByVal lel As Single, ByVal exLimit As Single) As Single
        ' With Single division, an exLimit of zero returns Infinity or NaN instead of throwing.
        Return lel / exLimit
    End Function
End Class
