' Computes a configuration list price by summing clamped price-mod percentages from unit mods and
' their sub-units, mullion mods, windowset mods and the common mods. CreateConfigListPrice walks
' these containers in that order and passes each mod list to CreateConfigPricingDetails. That
' function adds one "ConfigPD" extra field per counted mod and returns the list's sum. The grand
' total is then added to m_Common.ExtraFields as "ConfigLP", so every detail entry comes before
' it.
Partial Public Class Pricing
    Inherits GeneratedScript_Pricing

    Private Sub CreateConfigListPrice()

        Dim ConfigLP As Single = 0

        'Add Unit Price Mod Percents
        For container As Integer = 0 To m_lUnitPriceMods.Count - 1
            ConfigLP += CreateConfigPricingDetails(m_lUnitPriceMods(container), m_lUnitPriceMods(container).lPriceMods)

            ' A unit's sub-unit lists are keyed by SubUnitTypes and are summed in index order
            ' after the unit's own mods.
            For Each SubUnit As SubUnitTypes In m_lUnitPriceMods(container).lSubUnits.Keys
                For i As Integer = 0 To m_lUnitPriceMods(container).lSubUnits(SubUnit).Count - 1
                    ConfigLP += CreateConfigPricingDetails(m_lUnitPriceMods(container).lSubUnits(SubUnit)(i), m_lUnitPriceMods(container).lSubUnits(SubUnit)(i).lPriceMods)
                Next i
            Next
        Next
        'Add Mullion Price Mod Percents
        For container As Integer = 0 To m_lMullPriceMods.Count - 1
            ConfigLP += CreateConfigPricingDetails(m_lMullPriceMods(container), m_lMullPriceMods(container).lPriceMods)
        Next
        'Add Windowset Price Mod Percents
        For container As Integer = 0 To m_lWindowsetPriceMods.Count - 1
            ConfigLP += CreateConfigPricingDetails(m_lWindowsetPriceMods(container), m_lWindowsetPriceMods(container).lPriceMods)
        Next
        'Add Common Price Mods
        ConfigLP += CreateConfigPricingDetails(Nothing, m_CommonPriceMods.lPriceMods)
        ' Common mods have no container, so they are passed with Nothing and get no prefix or
        ' suffix; a total of 12.5 is written as "12.50".
        m_Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("ConfigLP", ConfigLP.ToString("F2")))
    End Sub

    ''' <summary>
    ''' Container may be Nothing, in which case the name is used bare.
    ''' </summary>
    Private Function CreateConfigPricingDetails(ByVal Container As NonCS_Pricing.PriceModContainer, ByVal PriceModList As NonCS_Pricing.ScriptPriceModList) As Single
        Dim ConfigLP As Single = 0

        For Each PriceMod As NonCS_Pricing.ScriptPriceMod In PriceModList
            If PriceMod IsNot Nothing Then
                Dim ModPercent As Single = PriceMod.Value

                'Set ModPercent to MinValue or MaxValue if needed
                If ModPercent < PriceMod.MinValue Then
                    ' For example, Value 15 with MaxValue 10 is counted as 10.
                    ModPercent = PriceMod.MinValue
                ElseIf ModPercent > PriceMod.MaxValue Then
                    ModPercent = PriceMod.MaxValue
                End If

                'Include PriceMod's Value it if's not temporary, isn't zero value unless specified and isn't being flagged to ignore.
                If PriceMod.Temporary = False AndAlso PriceMod.Category = NonCS_Pricing.ScriptPriceModCategory.Standard AndAlso ModPercent < 999999 Then
                    ' These two checks use the unclamped Value, so Value 0 with VisibleWhenZero
                    ' False is skipped even if MinValue 5 would clamp it to 5.
                    If PriceMod.Value <> 0 OrElse PriceMod.VisibleWhenZero = True Then
                        If PriceMod.Value < 999999 Then
                            Dim sConfigPD As String = ""

                            'Format Config Pricing Detail Mod to show Name,Value,NonPrefixName
                            Dim ModNamePrefix As String = ""
                            If Container IsNot Nothing Then ModNamePrefix = Container.ModNamePrefix
                            Dim ModNameSuffix As String = ""
                            If Container IsNot Nothing Then ModNameSuffix = Container.ModNameSuffix
                            ' The detail reads prefixed name, two-decimal percent, then the plain
                            ' name.
                            sConfigPD = sConfigPD & ModNamePrefix & PriceMod.Name & ModNameSuffix
                            sConfigPD = sConfigPD & "," & ModPercent.ToString("F2")
                            sConfigPD = sConfigPD & "," & PriceMod.Name

                            ' Compressed and then Base64-encoded so the stored value is plain
                            ' text.
                            sConfigPD = Convert.ToBase64String(CommonLibrary.Zip.ZipData(sConfigPD))
                            m_Common.ExtraFields.Add(New CommonLibrary.NameValue.clsNameValue("ConfigPD", sConfigPD))

                            ' Only mods that pass every check add to the returned sum.
                            ConfigLP = ConfigLP + ModPercent
                        End If
                    End If
                End If
            End If
        Next

        Return ConfigLP
    End Function

End Class
