''' <summary>
''' Two basket summary panels keep totals in fields set through properties, and write them into
''' their labels only when ShowValues is called. Setting a property does not refresh the labels, so
''' callers set GoodsValue and VATValue first, and for the second panel CostValue and MassValue too,
''' then call ShowValues. ResetValues puts back the bare captions. Gross is worked out from goods
''' plus VAT each time rather than stored. The second panel also shows cost, margin and mass, and
''' colours a negative margin.
''' </summary>
Public Class ucBasketSummarySimple

    Private mdblGoodsValue As Double
    Private mdblVATValue As Double


    Public Sub ResetValues()

        lblGoodsValue.Text = "Goods:"
        lblVATValue.Text = "VAT:"
        lblGrossValue.Text = "Gross:"

    End Sub

    ''' <summary>
    ''' When blnShowVAT is false, only the goods label is rewritten, captioned "Order Value" or
    ''' "Sales" by blnOrderValue. The VAT and gross labels are hidden but keep their old text. For
    ''' example, goods 100 and VAT 20 show "Gross: 120.00".
    ''' </summary>
    Public Sub ShowValues(ByVal blnShowVAT As Boolean, ByVal blnOrderValue As Boolean)

        If blnShowVAT Then
            lblGoodsValue.Text = "Goods: " & Format(mdblGoodsValue, "0.00")
            lblVATValue.Text = "VAT: " & Format(mdblVATValue, "0.00")
            lblGrossValue.Text = "Gross: " & Format(mdblGoodsValue + mdblVATValue, "0.00")
            lblVATValue.Visible = True
            lblGrossValue.Visible = True
        Else
            If blnOrderValue Then
                lblGoodsValue.Text = "Order Value: " & Format(mdblGoodsValue, "0.00")
            Else
                lblGoodsValue.Text = "Sales: " & Format(mdblGoodsValue, "0.00")
            End If
            lblVATValue.Visible = False
            lblGrossValue.Visible = False
        End If

    End Sub

    Public Property GoodsValue() As Double
        Get
            Return mdblGoodsValue
        End Get
        Set(ByVal value As Double)
            mdblGoodsValue = value
        End Set
    End Property

    Public Property VATValue() As Double
        Get
            Return mdblVATValue
        End Get
        Set(ByVal value As Double)
            mdblVATValue = value
        End Set
    End Property

    ''' <summary>
    ''' Computed on every read, so it always follows the two setters.
    ''' </summary>
    Public ReadOnly Property GrossValue() As Double
        Get
            Return mdblGoodsValue + mdblVATValue
        End Get
    End Property

End Class

Public Class ucBasketSummaryWithVAT

    Private mdblGoodsValue As Double
    Private mdblVATValue As Double
    Private mdblCostValue As Double
    Private mdblMassValue As Double


    ''' <summary>
    ''' Also resets the margin colour, because ShowValues may have left it as Tomato.
    ''' </summary>
    Public Sub ResetValues()

        lblGoodsValue.Text = "Goods:"
        lblVATValue.Text = "VAT:"
        lblGrossValue.Text = "Gross:"
        lblCostValue.Text = "Cost:"
        lblMargin.Text = "Margin:"
        lblMass.Text = "Mass:"
        lblMargin.ForeColor = Color.FromKnownColor(KnownColor.ControlText)

    End Sub

    ''' <summary>
    ''' dblMargin is goods minus cost, worked out before the branch, so cost and margin show in both
    ''' modes. For example, goods 200 and cost 150 give "Margin: 50.00 (25.0%)", while cost 250
    ''' gives "Margin: -50.00 (-25.0%)".
    ''' </summary>
    Public Sub ShowValues(ByVal blnShowVAT As Boolean)

        Dim dblMargin As Double

        dblMargin = mdblGoodsValue - mdblCostValue
        If blnShowVAT Then
            lblGoodsValue.Text = "Goods: " & Format(mdblGoodsValue, "0.00")
            lblVATValue.Text = "VAT: " & Format(mdblVATValue, "0.00")
            lblGrossValue.Text = "Gross: " & Format(mdblGoodsValue + mdblVATValue, "0.00")
            lblVATValue.Visible = True
            lblGrossValue.Visible = True
        Else
            lblGoodsValue.Text = "Sales: " & Format(mdblGoodsValue, "0.00")
            lblVATValue.Visible = False
            lblGrossValue.Visible = False
        End If
        lblCostValue.Text = "Cost: " & Format(mdblCostValue, "0.00")
        ' Goods of zero or less skip the percentage, which avoids dividing by zero. The colour
        ' below still follows dblMargin, so goods 0 with cost 10 shows "n/a" in Tomato.
        If mdblGoodsValue > 0 Then
            lblMargin.Text = "Margin: " & Format(dblMargin, "0.00") & " (" & Format(dblMargin / mdblGoodsValue, "0.0%") & ")"
        Else
            lblMargin.Text = "Margin: n/a"
        End If
        ' The "0" format rounds mass to a whole number.
        lblMass.Text = "Mass: " & Format(mdblMassValue, "0") & " Kg"
        If dblMargin < 0 Then
            lblMargin.ForeColor = Color.Tomato
        Else
            lblMargin.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
        End If

    End Sub

    Public Property GoodsValue() As Double
        Get
            Return mdblGoodsValue
        End Get
        Set(ByVal value As Double)
            mdblGoodsValue = value
        End Set
    End Property

    Public Property VATValue() As Double
        Get
            Return mdblVATValue
        End Get
        Set(ByVal value As Double)
            mdblVATValue = value
        End Set
    End Property

    Public ReadOnly Property GrossValue() As Double
        Get
            Return mdblGoodsValue + mdblVATValue
        End Get
    End Property

    Public Property CostValue() As Double
        Get
            Return mdblCostValue
        End Get
        Set(ByVal value As Double)
            mdblCostValue = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a fraction rather than a percentage, for example 0.25. It returns 0 when goods are
    ''' not positive, the same value as break-even.
    ''' </summary>
    Public ReadOnly Property MarginValue() As Double
        Get
            If mdblGoodsValue > 0 Then
                Return (mdblGoodsValue - mdblCostValue) / mdblGoodsValue
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property MassValue() As Double
        Get
            Return mdblMassValue
        End Get
        Set(ByVal value As Double)
            mdblMassValue = value
        End Set
    End Property

End Class
