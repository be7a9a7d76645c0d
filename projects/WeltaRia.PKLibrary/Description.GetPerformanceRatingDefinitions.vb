' Builds the list of performance rating definitions for a window group. It takes the list from the
' base class and appends columns for unit ID, the NFRC CPD number, Energy Star zones and door
' ratings, Canadian ratings, and metric U-value and air leakage. It then walks the whole list,
' which now holds both base and added entries. In that pass it rewrites the descriptions of
' several base rating names and assigns each known name either a part-array or a glass visibility.
' Fetching the actual rating values is passed straight through to the base class unchanged.
Option Strict Off
Option Explicit On

Imports WeltaRia.PartList.Data
Partial Public Class Description
    Inherits NonCS_Description
    Public Overrides Function GetPerformanceRatingDefinitions(ByVal WindowGroup As AWindowGroup) As PerformanceRatingDefinitionList
        ' The base list is extended in place, and this same object is returned, so every addition
        ' and edit below lands in what the base produced for this window group.
        Dim p_Ratings As PerformanceRatingDefinitionList = MyBase.GetPerformanceRatingDefinitions(WindowGroup)

        ' Order values are assigned independently of the sequence of Add calls. Unit ID gets -1,
        ' which is below every other Order set in this method.
        p_Ratings.Add(New PerformanceRatingDefinition() With { _
                         .BackendName = "Unit ID", _
                         .Description = "Unit Identificator", _
                         .DisplayName = "Unit ID", _
                         .NotApplicableValue = "-", _
                         .NotSetValue = "-", _
                         .Order = -1 _
                         })
        p_Ratings.Add(New PerformanceRatingDefinition() With { _
                         .BackendName = "NFRC CPD #", _
                         .Description = "NFRC CPD #", _
                         .DisplayName = "NFRC CPD #", _
                         .NotApplicableValue = "-", _
                         .NotSetValue = "-", _
                         .Order = 8 _
                         })
        p_Ratings.Add(New PerformanceRatingDefinition() With { _
                             .BackendName = "ES S Zone", _
                             .Description = "Energy Star Southern Zone", _
                             .DisplayName = "ES S Zone", _
                             .NotApplicableValue = "-", _
                             .NotSetValue = "-", _
                             .Order = 9 _
                             })
        p_Ratings.Add(New PerformanceRatingDefinition() With { _
                     .BackendName = "ES S/C Zone", _
                     .Description = "Energy Star South/Central Zone", _
                     .DisplayName = "ES S/C Zone", _
                     .NotApplicableValue = "-", _
                     .NotSetValue = "-", _
                     .Order = 10 _
                     })
        p_Ratings.Add(New PerformanceRatingDefinition() With { _
                             .BackendName = "ES N/C Zone", _
                             .Description = "Energy Star North/Central Zone", _
                             .DisplayName = "ES N/C Zone", _
                             .NotApplicableValue = "-", _
                             .NotSetValue = "-", _
                             .Order = 11 _
                             })
        p_Ratings.Add(New PerformanceRatingDefinition() With { _
                             .BackendName = "ES N Zone", _
                             .Description = "Energy Star Northern Zone", _
                             .DisplayName = "ES N Zone", _
                             .NotApplicableValue = "-", _
                             .NotSetValue = "-", _
                             .Order = 12 _
                             })

        ' Canada ES is added before Canada ER but gets Order 17, one above Canada ER's 16. The
        ' insertion sequence and the Order ranking therefore differ.
        p_Ratings.Add(New PerformanceRatingDefinition() With { _
                     .BackendName = "Canada ES", _
                     .Description = "Canada Energy Star", _
                     .DisplayName = "Canada ES", _
                     .NotApplicableValue = "-", _
                     .NotSetValue = "-", _
                     .Order = 17 _
                     })
        p_Ratings.Add(New PerformanceRatingDefinition() With { _
             .BackendName = "Canada ER", _
             .Description = "Canada Energy Rating (ER)", _
             .DisplayName = "Canada ER", _
             .NotApplicableValue = "-", _
             .NotSetValue = "-", _
             .Order = 16 _
             })
        p_Ratings.Add(New PerformanceRatingDefinition() With { _
             .BackendName = "Metric U-Value", _
             .Description = "Metric U-Value", _
             .DisplayName = "Metric U-Value", _
             .NotApplicableValue = "-", _
             .NotSetValue = "-", _
             .Order = 18 _
             })

        ' The two door entries take Orders 13 and 14, between the Energy Star zones (9 to 12) and
        ' Canada ER (16). No entry added here uses 15.
        p_Ratings.Add(New PerformanceRatingDefinition() With { _
             .BackendName = "ES Door N & N/C Zones", _
             .Description = "Energy Star Door Northern & North/Central Zones", _
             .DisplayName = "ES Door N & N/C Zones", _
             .NotApplicableValue = "-", _
             .NotSetValue = "-", _
             .Order = 13 _
             })
        p_Ratings.Add(New PerformanceRatingDefinition() With { _
             .BackendName = "ES Door All 50 States", _
             .Description = "Energy Star Door All 50 States", _
             .DisplayName = "ES Door All 50 States", _
             .NotApplicableValue = "-", _
             .NotSetValue = "-", _
             .Order = 14 _
             })

        p_Ratings.Add(New PerformanceRatingDefinition() With { _
                    .BackendName = "Metric AL", _
                    .Description = "Metric Air Leakage (AL)", _
                    .DisplayName = "Metric AL", _
                    .NotApplicableValue = "-", _
                    .NotSetValue = "-", _
                    .Order = 19 _
                    })

        ' Entries are matched on exact BackendName strings. With no Option Compare given, the
        ' comparison is binary and case-sensitive, so a base name spelled differently gets neither
        ' a new description nor a visibility.
        For Each ratingDef In p_Ratings
            Select Case ratingDef.BackendName
                ' U-Value hits an empty branch, so it keeps whatever description it arrived with.
                Case "U-Value"
                Case "SHGC"
                    ratingDef.Description = "Solar Heat Gain Coefficient (SHGC)"
                Case "VT"
                    ratingDef.Description = "Visible Transmittance (VT)"
                Case "AL"
                    ratingDef.Description = "Air Leakage (AL)"
                Case "CR"
                    ratingDef.Description = "Condensation Resistance (CR)"
            End Select
            ' This second Select runs separately from the first, so each entry's visibility is
            ' decided by its name alone, whether or not its description was changed. A name listed
            ' in neither branch keeps its existing visibility.
            Select Case ratingDef.BackendName
                ' Both the imperial and metric air leakage entries are set to PartArray. Every
                ' other name listed below is set to Glass, including base names such as U-Value
                ' and CR.
                Case "AL", "Metric AL"
                    ratingDef.Visibility = PerformanceRatingDefinitionVisibility.PartArray
                Case "Unit ID", _
                "U-Value", "SHGC", "VT", "CR", "NFRC CPD #", "ES S Zone", _
                "ES S/C Zone", "ES N/C Zone", "ES N Zone", "Canada ES", _
                "Canada ER", "Metric U-Value", "ES Door N & N/C Zones", _
                "ES Door All 50 States"
                    ratingDef.Visibility = PerformanceRatingDefinitionVisibility.Glass
            End Select
        Next ratingDef

        Return p_Ratings
    End Function
    ''' <summary>
    ''' Delegates directly to the base implementation, passing the same window and attribute cache
    ''' and adding nothing of its own.
    ''' </summary>
    Protected Overrides Function GetPerformanceRatings(ByVal window As AWindow, ByVal AttrCache As Dictionary(Of String, String)) As NonCS_Description.Struct_PerformaceRatings
        Return MyBase.GetPerformanceRatings(window, AttrCache)
    End Function
End Class
