Imports System.ComponentModel

Namespace NORNERIO.Standard.BaseClasses.Enums
    ''' <summary>Database systems a MultiBaseCS database can live in.</summary>
    Public Enum eDBMS
        ''' <summary>
        ''' Each member's Description gives the text to show for it.
        ''' </summary>
        <Description("Access")> Access = 1
        <Description("SQL Server Compact")> SqlServerCompact = 2
        <Description("SQL Server")> SQLServer = 3
        <Description("Oracle")> Oracle = 4
        ''' <summary>
        ''' This is a second name for the value 4 and has no Description of its own; ToString of 4
        ''' may give either name.
        ''' </summary>
        OracleDBMS = Oracle
        <Description("PostgreSQL")> PostgreSQL = 5
    End Enum

    ''' <summary>The federal states, numbered as in the Bundesland menu.</summary>
    Public Enum eBundeslaender
        ''' <summary>
        ''' The states run from 20001 to 20017, with Deutschland at 20016 before Berlin at 20017, so
        ''' the numbers do not follow name order.
        ''' </summary>
        <Description("Baden-Württemberg")> Baden_Wuerttemberg = 20001
        ''' <summary>
        ''' This is the umlaut spelling for the same value as Baden_Wuerttemberg, and it carries no
        ''' Description.
        ''' </summary>
        Baden_Württemberg = Baden_Wuerttemberg
        <Description("Bayern")> Bayern = 20002
        <Description("Brandenburg")> Brandenburg = 20003
        <Description("Bremen")> Bremen = 20004
        <Description("Hamburg")> Hamburg = 20005
        <Description("Hessen")> Hessen = 20006
        <Description("Mecklenburg-Vorpommern")> Mecklenburg_Vorpommern = 20007
        <Description("Niedersachsen")> Niedersachsen = 20008
        <Description("Nordrhein-Westfalen")> Nordrhein_Westfalen = 20009
        <Description("Rheinland-Pfalz")> Rheinland_Pfalz = 20010
        <Description("Saarland")> Saarland = 20011
        <Description("Sachsen")> Sachsen = 20012
        <Description("Sachsen-Anhalt")> Sachsen_Anhalt = 20013
        <Description("Schleswig-Holstein")> Schleswig_Holstein = 20014
        <Description("Thüringen")> Thueringen = 20015
        <Description("Deutschland")> Deutschland = 20016
        <Description("Berlin")> Berlin = 20017
        ''' <summary>
        ''' Lies outside the 20001 to 20017 run of the German states.
        ''' </summary>
        <Description("Salzburg")> AT_Salzburg = 30005
    End Enum
End Namespace
