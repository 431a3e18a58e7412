' Lists Minnesota counties, with split counties as separate North, South or Central members;
' values count up from Undefined at 0 in the declared order.
Option Strict On
Option Explicit On
Option Infer On

Public Enum eMinnesotaCounty

   Undefined

   Aitkin
   Anoka
   Becker
   BeltramiNorth
   BeltramiSouth
   Benton
   BigStone
   BlueEarth
   Brown
   Carlton
   Carver
   CassNorth
   CassSouth
   Chippewa
   Chisago
   Clay
   Clearwater
   CookNorth
   CookSouth
   Cottonwood
   CrowWing
   Dakota
   Dodge
   Douglas
   Faribault
   Fillmore
   Freeborn
   Goodhue
   Grant
   Hennepin
   Houston
   Hubbard
   Isanti
   ItascaNorth
   ItascaSouth
   Jackson
   Kanabec
   Kandiyohi
   Kittson
   Koochiching
   LacQuiParle
   Lake
   LakeoftheWoodsNorth
   LakeoftheWoodsSouth
   LeSueur
   Lincoln
   Lyon
   Mahnomen
   Marshall
   Martin
   McLeod
   Meeker
   MilleLacs
   Morrison
   Mower
   Murray
   Nicollet
   Nobles
   Norman
   Olmsted
   Ottertail
   Pennington
   Pine
   Pipestone
   Polk
   Pope
   Ramsey
   RedLake
   Redwood
   Renville
   Rice
   Rock
   Roseau
   Scott
   Sherburne
   Sibley
   Stearns
   Steele
   Stevens
   StLouisCentral
   StLouisNorth
   StLouisSouth
   Swift
   Todd
   Traverse
   Wabasha
   Wadena
   Waseca
   Washington
   Watonwan
   Wilkin
   Winona
   Wright
   YellowMedicine

   ''' <summary>
   ''' These three North Shore members come last, after YellowMedicine, so inserting a county
   ''' anywhere above them would renumber them; MinnesotaCounties.ToString has no case for them and
   ''' returns Nothing.
   ''' </summary>
   CookNorthShore
   LakeNorthShore
   StLouisNorthShore
End Enum
