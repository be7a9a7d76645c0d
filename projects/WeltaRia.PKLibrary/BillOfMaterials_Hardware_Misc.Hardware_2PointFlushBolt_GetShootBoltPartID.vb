Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Maps a bolt length to a stock flush-bolt part number, or "MadeToOrderShootBolt" past the
    ''' largest stock limit.
    ''' </summary>
    Private Function Hardware_2PointFlushBolt_GetShootBoltPartID(ByVal sLength As Single) As String

        Dim ShootBoltID As String = ""

        ' Cases must stay in ascending order because the first match wins and each limit is
        ' inclusive. For example, 40.0 passes 39.84375 and gives "5144800". Zero or negative
        ' lengths get the smallest part.
        Select Case sLength
            Case Is <= 26.96875F     'Length: 1-1/16
                ShootBoltID = "5143490"
            Case Is <= 39.84375F     'Length: 1-9/16
                ShootBoltID = "5145060"
            Case Is <= 42.96875F     'Length: 1-11/16
                ShootBoltID = "5144800"
            Case Is <= 47.6875F      'Length: 1-7/8
                ShootBoltID = "5144560"
            Case Is <= 56.457F       'Length: 2-7/32
                ShootBoltID = "5163650"
            Case Is <= 66.765625F    'Length: 2-5/8
                ShootBoltID = "5112500"
            Case Is <= 87.203125F    'Length: 3-7/16
                ShootBoltID = "5163860"
            ' NaN fails every comparison, so it lands here as well.
            Case Else
                ShootBoltID = "MadeToOrderShootBolt"
        End Select


        'Panel Flush Bolt	    5143490	    1-1/16   
        'Panel Flush Bolt	    5145060	    1-9/16   
        'Panel Flush Bolt	    5144800	    1-11/16  
        'Panel Flush Bolt	    5144560	    1-7/8    
        'Panel Flush Bolt	    5163650	    2-7/32   
        'Panel Flush Bolt	    5112500	    2-5/8    
        'Panel Flush Bolt	    5163860	    3-7/16   

        Return ShootBoltID

    End Function

End Class
