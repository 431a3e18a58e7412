' Turns an eMinnesotaCounty value into the county's display name with one shared Select Case
' lookup, on a class that cannot be instantiated. Most members map to their county name with
' spaces restored. Counties split into zones get the zone in parentheses, so BeltramiNorth gives
' "Beltrami (North)". There are two different empty results: Undefined gives an empty string,
' while any value without a case gives Nothing. That second group includes the three North Shore
' members at the end of the enum, so a caller that compares against "" will not catch them.
Option Explicit On
Option Strict On
Option Infer Off

''' <summary>
''' NotInheritable with only shared members, so it serves only as a holder for the lookup.
''' </summary>
Public NotInheritable Class MinnesotaCounties

#Region "Constructors"

   ''' <summary>
   ''' Private and empty so no instance can be created; call the function as
   ''' MinnesotaCounties.ToString(value).
   ''' </summary>
   Private Sub New()
   End Sub

#End Region

#Region "Public Methods"

   ''' <summary>
   ''' Takes the enum rather than a name, so the spelling and spacing of the output live only in
   ''' this method; a new enum member needs a new case here, or it falls to Case Else.
   ''' </summary>
   Public Shared Function ToString(ByVal aiValue As eMinnesotaCounty) As String


      ' Each enum member appears in at most one case, so the order of the cases has no effect on
      ' the result.
      Select Case aiValue
         Case eMinnesotaCounty.Undefined

            ' An empty string, not Nothing, marks the explicit no-county value;
            ' String.IsNullOrEmpty treats it and the Case Else result alike, but an equality test
            ' against "" does not.
            Return ""
         Case eMinnesotaCounty.Aitkin

            Return "Aitkin"
         Case eMinnesotaCounty.Anoka

            Return "Anoka"
         Case eMinnesotaCounty.Becker

            Return "Becker"
         ' Split counties carry their zone in parentheses after the county name: BeltramiSouth
         ' returns "Beltrami (South)", so the two zones sort next to each other.
         Case eMinnesotaCounty.BeltramiNorth

            Return "Beltrami (North)"
         Case eMinnesotaCounty.BeltramiSouth

            Return "Beltrami (South)"
         Case eMinnesotaCounty.Benton

            Return "Benton"
         Case eMinnesotaCounty.BigStone

            Return "Big Stone"
         Case eMinnesotaCounty.BlueEarth

            Return "Blue Earth"
         Case eMinnesotaCounty.Brown

            Return "Brown"
         Case eMinnesotaCounty.Carlton

            Return "Carlton"
         Case eMinnesotaCounty.Carver

            Return "Carver"
         Case eMinnesotaCounty.CassNorth

            Return "Cass (North)"
         Case eMinnesotaCounty.CassSouth

            Return "Cass (South)"
         Case eMinnesotaCounty.Chippewa

            Return "Chippewa"
         Case eMinnesotaCounty.Chisago

            Return "Chisago"
         Case eMinnesotaCounty.Clay

            Return "Clay"
         Case eMinnesotaCounty.Clearwater

            Return "Clearwater"
         Case eMinnesotaCounty.CookNorth

            ' Only CookNorth and CookSouth are handled here; the separate CookNorthShore member
            ' has no case and returns Nothing.
            Return "Cook (North)"
         Case eMinnesotaCounty.CookSouth

            Return "Cook (South)"
         Case eMinnesotaCounty.Cottonwood

            Return "Cottonwood"
         Case eMinnesotaCounty.CrowWing

            Return "Crow Wing"
         Case eMinnesotaCounty.Dakota

            Return "Dakota"
         Case eMinnesotaCounty.Dodge

            Return "Dodge"
         Case eMinnesotaCounty.Douglas

            Return "Douglas"
         Case eMinnesotaCounty.Faribault

            Return "Faribault"
         Case eMinnesotaCounty.Fillmore

            Return "Fillmore"
         Case eMinnesotaCounty.Freeborn

            Return "Freeborn"
         Case eMinnesotaCounty.Goodhue

            Return "Goodhue"
         Case eMinnesotaCounty.Grant

            Return "Grant"
         Case eMinnesotaCounty.Hennepin

            Return "Hennepin"
         Case eMinnesotaCounty.Houston

            Return "Houston"
         Case eMinnesotaCounty.Hubbard

            Return "Hubbard"
         Case eMinnesotaCounty.Isanti

            Return "Isanti"
         Case eMinnesotaCounty.ItascaNorth

            Return "Itasca (North)"
         Case eMinnesotaCounty.ItascaSouth

            Return "Itasca (South)"
         Case eMinnesotaCounty.Jackson

            Return "Jackson"
         Case eMinnesotaCounty.Kanabec

            Return "Kanabec"
         Case eMinnesotaCounty.Kandiyohi

            Return "Kandiyohi"
         Case eMinnesotaCounty.Kittson

            Return "Kittson"
         Case eMinnesotaCounty.Koochiching

            Return "Koochiching"
         Case eMinnesotaCounty.LacQuiParle

            ' The output spelling is not derived from the member name: LacQuiParle becomes "Lac
            ' qui Parle" with lowercase words, so the text cannot be rebuilt by splitting the
            ' identifier at its capitals.
            Return "Lac qui Parle"
         Case eMinnesotaCounty.Lake

            Return "Lake"
         Case eMinnesotaCounty.LakeoftheWoodsNorth

            Return "Lake of the Woods (North)"
         Case eMinnesotaCounty.LakeoftheWoodsSouth

            Return "Lake of the Woods (South)"
         Case eMinnesotaCounty.LeSueur

            Return "Le Sueur"
         Case eMinnesotaCounty.Lincoln

            Return "Lincoln"
         Case eMinnesotaCounty.Lyon

            Return "Lyon"
         Case eMinnesotaCounty.Mahnomen

            Return "Mahnomen"
         Case eMinnesotaCounty.Marshall

            Return "Marshall"
         Case eMinnesotaCounty.Martin

            Return "Martin"
         Case eMinnesotaCounty.McLeod

            Return "McLeod"
         Case eMinnesotaCounty.Meeker

            Return "Meeker"
         Case eMinnesotaCounty.MilleLacs

            Return "Mille Lacs"
         Case eMinnesotaCounty.Morrison

            Return "Morrison"
         Case eMinnesotaCounty.Mower

            Return "Mower"
         Case eMinnesotaCounty.Murray

            Return "Murray"
         Case eMinnesotaCounty.Nicollet

            Return "Nicollet"
         Case eMinnesotaCounty.Nobles

            Return "Nobles"
         Case eMinnesotaCounty.Norman

            Return "Norman"
         Case eMinnesotaCounty.Olmsted

            Return "Olmsted"
         Case eMinnesotaCounty.Ottertail

            ' Ottertail is one word in the enum but two in the output, "Otter Tail".
            Return "Otter Tail"
         Case eMinnesotaCounty.Pennington

            Return "Pennington"
         Case eMinnesotaCounty.Pine

            Return "Pine"
         Case eMinnesotaCounty.Pipestone

            Return "Pipestone"
         Case eMinnesotaCounty.Polk

            Return "Polk"
         Case eMinnesotaCounty.Pope

            Return "Pope"
         Case eMinnesotaCounty.Ramsey

            Return "Ramsey"
         Case eMinnesotaCounty.RedLake

            Return "Red Lake"
         Case eMinnesotaCounty.Redwood

            Return "Redwood"
         Case eMinnesotaCounty.Renville

            Return "Renville"
         Case eMinnesotaCounty.Rice

            Return "Rice"
         Case eMinnesotaCounty.Rock

            Return "Rock"
         Case eMinnesotaCounty.Roseau

            Return "Roseau"
         Case eMinnesotaCounty.Scott

            Return "Scott"
         Case eMinnesotaCounty.Sherburne

            Return "Sherburne"
         Case eMinnesotaCounty.Sibley

            Return "Sibley"
         Case eMinnesotaCounty.Stearns

            Return "Stearns"
         Case eMinnesotaCounty.Steele

            Return "Steele"
         Case eMinnesotaCounty.Stevens

            Return "Stevens"
         Case eMinnesotaCounty.StLouisCentral

            ' St. Louis is split three ways, into Central, North and South, and each keeps the
            ' abbreviation with its period.
            Return "St. Louis (Central)"
         Case eMinnesotaCounty.StLouisNorth

            Return "St. Louis (North)"
         Case eMinnesotaCounty.StLouisSouth

            Return "St. Louis (South)"
         Case eMinnesotaCounty.Swift

            Return "Swift"
         Case eMinnesotaCounty.Todd

            Return "Todd"
         Case eMinnesotaCounty.Traverse

            Return "Traverse"
         Case eMinnesotaCounty.Wabasha

            Return "Wabasha"
         Case eMinnesotaCounty.Wadena

            Return "Wadena"
         Case eMinnesotaCounty.Waseca

            Return "Waseca"
         Case eMinnesotaCounty.Washington

            Return "Washington"
         Case eMinnesotaCounty.Watonwan

            Return "Watonwan"
         Case eMinnesotaCounty.Wilkin

            Return "Wilkin"
         Case eMinnesotaCounty.Winona

            Return "Winona"
         Case eMinnesotaCounty.Wright

            Return "Wright"
         Case eMinnesotaCounty.YellowMedicine

            Return "Yellow Medicine"
         ' Reached by CookNorthShore, LakeNorthShore and StLouisNorthShore, and by any integer
         ' cast to eMinnesotaCounty that matches no member, such as CType(200, eMinnesotaCounty).
         Case Else

            ' Nothing, unlike the empty string for Undefined, lets a caller tell an unlisted value
            ' apart from the explicit no-county value.
            Return Nothing
      End Select

   End Function

#End Region

End Class
