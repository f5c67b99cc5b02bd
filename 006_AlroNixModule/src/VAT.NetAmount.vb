''' <summary>
''' Written for the build from its caller (OrderInVC, which prices an advance invoice row from a
''' gross balance): the net part of a gross amount under this VAT key.
''' </summary>
Partial Public Class VAT
    ''' <summary>The net amount of a gross one: gross / (1 + KeyValue), e.g. 12700 at 0.27 gives 10000.</summary>
    Public Function WithourVAT(ByVal _GrossAmount As Double) As Double
        Return _GrossAmount / (1 + KeyValue)
    End Function
End Class
