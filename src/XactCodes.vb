''' <summary>
''' Holds four fixed lookup tables that map line-item code strings to human-readable descriptions,
''' grouped by kind of work: felt-inclusive roofing, tree removal, debris hauling and dumpsters, and
''' gutters. The tables are shared fields built once, when the class is first used, so callers read
''' them directly without creating an instance. No member here links one table to another, and each
''' table is consulted on its own by exact key.
''' </summary>
Public Class XactCodes
    ''' <summary>
    ''' Every description in this table names felt, and every key starts with "RFG". Lookups use the
    ''' default case-sensitive ordinal comparer, so the key must match exactly: "RFG500", "RFG500-"
    ''' and "RFG500I" are three distinct entries, and "rfg500" finds nothing. Reading a missing key
    ''' through the indexer throws KeyNotFoundException, so use TryGetValue or ContainsKey when a
    ''' code may be absent. A duplicate key added to any initializer would throw while the class
    ''' initializes, leaving every shared table unusable.
    ''' </summary>
    Public Shared RoofingWithFelt As Dictionary(Of String, String) = New Dictionary(Of String, String) From {
        {"RFG240", "3 tab - 25 yr. - composition shingle roofing - incl. felt"},
        {"RFG300", "Laminated - comp. shingle rfg. - w/ felt"},
        {"RFG400", "Laminated - High grade - comp. shingle rfg. - w/ felt"},
        {"RFG400I", "Laminated - High grd - impact resist shingle - w/ felt"},
        {"RFG500", "Laminated - Deluxe grd - comp. shingle rfg. - w/ felt"},
        {"RFG500-", "Laminated - Premium grd - comp. shingle rfg. - w/ felt"},
        {"RFG500I", "Laminated - Premium grd - impact resist shingle - w/ felt"},
        {"RFG500SH", "Laminated - Shake look comp. shingle - w/felt"},
        {"RFG500SH+", "Laminated - Shake look Premium grd comp. shingle - w/felt"},
        {"RFG500SL", "Laminated - Slate look comp. shingle - w/felt"},
        {"RFG500SL-", "Laminated - Slate look Standard comp. shingle - w/felt"},
        {"RFG500SL+", "Laminated - Slate look Premium grd comp. shingle - w/felt"},
        {"RFGALU", "Aluminum shingle - including felt - mill finish"},
        {"RFGALU+", "Aluminum shingle - including felt - color finish"},
        {"RFGALUS", "Aluminum shake/slate - including felt - mill finish"},
        {"RFGALUS+", "Aluminum shake/slate - including felt - color finish"},
        {"RFGCOP", "Copper shingle - including felt"},
        {"RFGCOP+", "Copper shingle - including felt - High grade"},
        {"RFGCSH", "Synthetic composite rfg - Shake style - 50 yr.- incl. felt"},
        {"RFGCSL", "Synthetic composite rfg - Slate style - 50 yr. - incl felt"},
        {"RFGNRP240", "3 tab 25 yr comp shng. w/felt - per ind. material source"},
        {"RFGNRP300", "Lam. comp shng. w/felt - per ind. material source"},
        {"RFGNRP400", "Lam. High gr. comp shng. w/felt - per ind. material source"},
        {"RFGNRP40I", "Lam. High gr. imp. comp shng w/felt - per ind. mat. source"},
        {"RFGNRP50-", "Lam. Premium gr. comp shng. w/felt - per ind. mat. source"},
        {"RFGNRP500", "Lam. Deluxe gr. comp shng. w/felt - per ind. mat. source"},
        {"RFGNRP50I", "Lam. Prem. gr. impact comp shng w/felt-per ind mat. source"},
        {"RFGNRP5SH", "Lam. Shake comp shng. w/felt - per ind. material source"},
        {"RFGNRP5SH+", "Lam. Shake Premium comp shng. w/felt- per ind. mat. source"},
        {"RFGNRP5SL", "Lam. Slate comp shng. w/felt - per ind mat source"},
        {"RFGNRP5SL-", "Lam. Slate Standard comp shng. w/felt - per ind mat source"},
        {"RFGNRP5SL+", "Lam. Slate Premium comp shng. w/felt - per ind mat source"},
        {"RFGSTIL", "Steel tile/shake - granular coated - with felt"},
        {"RFGSTIL+", "Steel tile barrel/mission - granular coated - with felt"},
        {"RFGSTL", "Steel panel - tile/shake - mill finish - with felt"},
        {"RFGSTL+", "Steel panel - tile/shake - color finish - with felt"}
    }

    ''' <summary>
    ''' Every key here starts with "DMOT", and the trailing "&lt;" and "&gt;" are part of the key,
    ''' so "DMOTREE", "DMOTREE&lt;" and "DMOTREE&gt;" resolve to three different descriptions. In
    ''' the descriptions, a doubled quote inside a literal is the VB escape for one quote character,
    ''' so "12"" to 24""" is stored as 12" to 24". The field is Public Shared but not ReadOnly, so
    ''' any code can reassign or edit it, and every caller in the program sees the change.
    ''' </summary>
    Public Shared TreeNeedGroup As Dictionary(Of String, String) = New Dictionary(Of String, String) From
    {
        {"DMOTREE", "Tree - tear out and disposal - 12"" to 24"" diameter"},
        {"DMOTREE<", "Tree - tear out and disposal - under 12"" diameter"},
        {"DMOTREE>", "Tree - tear out and disposal - 24"" to 36"" diameter"},
        {"DMOTREELHR", "Tree - removal - per hour (Labor only)"},
        {"DMOTREEHR", "Tree - removal and disposal - per hour including equipment"},
        {"DMOTREEC", "Tree - removal - 12"" to 24"" diameter / large canopy"},
        {"DMOTREEC<", "Tree - removal - under 12"" diameter / large canopy"},
        {"DMOTREEC>", "Tree - removal - 24"" to 36"" diameter / large canopy"},
        {"DMOTSGR", "Tree stump grinding - 12"" to 24"" diameter - per stump"},
        {"DMOTSGR<", "Tree stump grinding - under 12"" diameter - per stump"},
        {"DMOTSGR>", "Tree stump grinding - 24"" to 36"" diameter - per stump"},
        {"DMOTREEBID", "Tree debris - removal and/or disposal (Bid Item)"},
        {"DMOTREEN", "Tree - tear out, no disposal - 12"" to 24"" diameter"},
        {"DMOTREEN<", "Tree - tear out, no disposal - under 12"" diameter"},
        {"DMOTREEN>", "Tree - tear out, no disposal - 24"" to 36"" diameter"},
        {"DMOTRLFN", "Tree - removal, no disposal - 12"" to 24"" diameter - LF"},
        {"DMOTRLFN<", "Tree - removal, no disposal - under 12"" diameter - LF"},
        {"DMOTRLFN>", "Tree - removal, no disposal - 24"" to 36"" diameter - LF"},
        {"DMOTREENC", "Tree - removal, no disposal- 12"" to 24"" dia./large canopy"},
        {"DMOTREENC<", "Tree - removal, no disposal- under 12"" dia./large canopy"},
        {"DMOTREENC>", "Tree - removal, no disposal- 24"" to 36"" dia./large canopy"},
        {"DMOTRLF", "Tree - tear out and disposal - 12"" to 24"" diameter - LF"},
        {"DMOTRLF<", "Tree - tear out and disposal - under 12"" diameter - LF"},
        {"DMOTRLF>", "Tree - tear out and disposal - 24"" to 36"" diameter - LF"},
        {"DMOTRLFC", "Tree - removal - 12"" to 24"" diameter / large canopy - LF"},
        {"DMOTRLFC<", "Tree - removal - under 12"" diameter / large canopy - LF"},
        {"DMOTRLFC>", "Tree - removal - 24"" to 36"" diameter / large canopy - LF"},
        {"DMOTRLFNC", "Tree - removal, no disp- 12"" to 24"" dia./large canopy - LF"},
        {"DMOTRLFNC<", "Tree - removal, no disp- under 12"" dia./large canopy - LF"},
        {"DMOTRLFNC>", "Tree - removal, no disp- 24"" to 36"" dia./large canopy - LF"}
     }

    ''' <summary>
    ''' These keys also start with "DMO", as the tree keys do, so a prefix test cannot tell the two
    ''' tables apart; check membership in this dictionary instead. Code that lists a table's entries
    ''' should not rely on their enumeration order.
    ''' </summary>
    Public Shared DumpsterNeedGroup As Dictionary(Of String, String) = New Dictionary(Of String, String) From
       {
        {"DMODTRUCK", "Single axle dump truck - per load - including dump fees"},
        {"DMODUMP", "Dumpster load - Approx. 20 yards, 4 tons of debris"},
        {"DMODUMP<", "Dumpster load - Approx. 12 yards, 1-3 tons of debris"},
        {"DMODUMP>", "Dumpster load - Approx. 30 yards, 5-7 tons of debris"},
        {"DMODUMP>>", "Dumpster load - Approx. 40 yards, 7-8 tons of debris"},
        {"DMOPU", "Haul debris - per pickup truck load - including dump fees"},
        {"DMODD", "Debris disposal - (Bid Item)"}
       }

    ''' <summary>
    ''' This group mixes key prefixes ("PNT", "SFG" and "CLN"), so only a lookup in this dictionary,
    ''' not a prefix test, identifies a gutter code. Values such as "up to 5""" end in three quotes:
    ''' an escaped quote followed by the closing quote of the literal. Keys that differ only by "+",
    ''' "++", "&lt;", "&gt;" or "&gt;&gt;" are separate entries and must be matched exactly.
    ''' </summary>
    Public Shared GutterNeedGroup As Dictionary(Of String, String) = New Dictionary(Of String, String) From
       {
        {"PNTGUTG", "Prime & paint gutter / downspout"},
        {"PNTGUTG>", "Prime & paint gutter / downspout - Oversized"},
        {"SFGGUTA", "Gutter / downspout - aluminum - up to 5"""},
        {"SFGGUTA>", "Gutter / downspout - aluminum - 6"""},
        {"SFGGUTA>>", "Gutter / downspout - aluminum - 7"" to 8"""},
        {"SFGGUTG", "Gutter / downspout - galvanized - up to 5"""},
        {"SFGGUTRS", "Gutter / downspout - Detach & reset"},
        {"SFGGRD", "Gutter guard/screen"},
        {"SFGGRD+", "Gutter guard/screen - High grade"},
        {"SFGGRD++", "Gutter guard/screen - Premium grade"},
        {"SFGGUTP", "Gutter / downspout - plastic"},
        {"CLNGUT", "Clean gutter/downspout"},
        {"SFGGSG", "Gutter splash guard"},
        {"SFGGUTAB", "Gutter / downspout - box - aluminum - 6"""},
        {"SFGGUTAB>", "Gutter / downspout - box - aluminum - 7"" to 8"""},
        {"SFGGUTC", "Gutter / downspout - copper - up to 5"""},
        {"SFGGUTC>", "Gutter / downspout - copper - 6"""},
        {"SFGGUTC>>", "Gutter / downspout - copper - 7"" to 8"""},
        {"SFGGUTGB", "Gutter / downspout - box - galvanized - 6"""},
        {"SFGGUTGB>", "Gutter / downspout - box - galvanized - 7"" to 8"""},
        {"SFGGUTMN", "Gutter - Labor Minimum"},
        {"SFGGRD1", "Gutter guard - one piece seamless gutter system"},
        {"SFGGRD+RS", "Gutter guard/screen - High grade - Detach & reset"},
        {"SFGGRDRS", "Gutter guard/screen - Detach & reset"},
        {"SFGGUTGC", "Gutter / downspout - galvanized - concealed"},
        {"SFGGUTM", "Mini-gutter - metal - mobile home"},
        {"SFGGUTHRA", "Gutter / downspout - half round - aluminum - 6"""},
        {"SFGGUTHRA<", "Gutter / downspout - half round - aluminum - up to 5"""},
        {"SFGGUTHRC", "Gutter / downspout - half round - copper - 6"""},
        {"SFGGUTHRC<", "Gutter / downspout - half round - copper - up to 5"""},
        {"SFGGUTHRC>", "Gutter / downspout - half round - copper - 7"" to 8"""},
        {"SFGGUTGS", "Gutter / downspout - galvanized - soldered - up to 5"""},
        {"SFGGUTGS>", "Gutter / downspout - galvanized - 6"" - soldered"},
        {"SFGGUTGS>>", "Gutter / downspout - galvanized - 7"" to 8"" - soldered"},
        {"SFGGUTHRG", "Gutter / downspout - half round - galvanized - 6"""},
        {"SFGGUTHRG<", "Gutter / downspout - half round - galvanized - up to 5"""},
        {"SFGGUTHRG>", "Gutter / downspout - half round - galvanized - 7"" to 8"""}
       }
End Class
