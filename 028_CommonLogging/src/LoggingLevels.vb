Imports Common.Util
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Values run from Task at 0 to Critical at 10, with higher numbers for more severe entries. Each
''' number matches the LoggingLevels member of the same name. ShortName supplies the ID prefix that
''' StringLogEntryRegistry reads through GetEnumDisplayValue, so changing a ShortName changes every
''' ID generated for that category. The registry's RegisterEntry strips the prefix by its current
''' length before parsing the number. Prefixes are either one letter or four, so generated IDs do
''' not share a fixed width: "E0001" beside "STRT0001". Because the underlying type is Byte, any new
''' value must stay within 0 to 255. A new member automatically gets its own counter in every
''' StringLogEntryRegistry constructor, which walk all enum values.
''' </summary>
Public Enum LogCategories As Byte
    ''' <summary>
    ''' A Critical Failure of the "Application".
    ''' Full shut-down of the appplication occurred.
    ''' </summary>
    <Display(ShortName:="C", Name:="Critical")> Critical = 10

    ''' <summary>
    ''' Something fatal occured whereupon an "Application" should terminate operations immediately.
    ''' </summary>
    <Display(ShortName:="E", Name:="Error")> [Error] = 9

    ''' <summary>
    ''' Non-Fatal Issues whereby the "Application" can usually still run but some features may fail.
    ''' </summary>
    <Display(ShortName:="W", Name:="Warning")> Warning = 8

    ''' <summary>
    ''' Not a warning for any sort of technical or logical failure, but it is a 
    ''' message that recommends any necessary actions a system user could take in
    ''' order to change beneficial changes to code execution via user-enacted manual changes.
    ''' Most recommendations should be manually user-enacted as they will alter the functioning 
    ''' of a program. However, some clerical recommendations may be automatically-applied, 
    ''' depending on the design of the programmers. If the system automatically applies recommendations, 
    ''' then those recommendations will likely be considered "Information" rather than "Recommendations".
    ''' </summary>
    <Display(ShortName:="R", Name:="Recommendation")> Recommendation = 7

    ''' <summary>
    ''' The default minimum level of all entries to a system's log - To log pure-information.
    ''' </summary>
    <Display(ShortName:="I", Name:="Information")> Information = 6

    ''' <summary>
    ''' Messages that deliver information regarding what an application/class
    ''' instance has started doing.
    ''' Things that would start/initialize resources like file systems, database connections,
    ''' input/output devices, sockets, threads, etc.
    ''' Ordinarily, you will want this by default. It is the highest level of verbosity
    ''' that's pretty quiet. You don't want to configure this as your default level
    ''' if you expect the poor soul who's running your app to tell you what's going on.
    ''' </summary>
    <Display(ShortName:="STRT", Name:="Start")> Start = 5

    ''' <summary>
    ''' All "Stop" events.
    ''' </summary>
    <Display(ShortName:="STOP", Name:="Stop")> [Stop] = 4

    ''' <summary>
    ''' All "Suspend" events.
    ''' </summary>
    <Display(ShortName:="SPND", Name:="Suspend")> Suspend = 3

    ''' <summary>
    ''' All "Resume" events.
    ''' </summary>
    <Display(ShortName:="RSME", Name:="Resume")> [Resume] = 2

    ''' <summary>
    ''' Would be for information that is diagnostically helpful
    ''' to you, the developer, or to qualified OEM field service engineers, 
    ''' but is more information than the average system administrator or
    ''' sophisticated user would know what to do with.
    ''' Entering and exiting of significant methods/functions and their parameters 
    ''' (why enter/exit) and return values fall in here. I don't recommend logging
    ''' variable assignment, unless you really need to see these when tracing a bug
    ''' through the code.
    ''' </summary>
    <Display(ShortName:="V", Name:="Verbose")> Verbose = 1

    ''' <summary>
    ''' Not actually a class of information.
    ''' A way of identifying thread IDs against a Log Entry.
    ''' </summary>
    <Display(ShortName:="T", Name:="Task")> Task = 0

End Enum

''' <summary>
''' The underlying type is signed so that All can sit at SByte.MinValue (-128), below every category
''' value, and None at SByte.MaxValue (127), above them. Members 0 to 10 share names and numbers
''' with LogCategories, so a level and a category of the same name have equal numeric values. All
''' and None have no matching category, and no LogCategories value reaches either extreme.
''' ValidateLog assigns members of this type to a log's DefaultLoggingLevel. New members must fit
''' within -128 to 127, and any value placed between the existing members changes which of them it
''' falls above or below when levels are compared numerically.
''' </summary>
Public Enum LoggingLevels As SByte

    ''' <summary>
    ''' Logs nothing.
    ''' </summary>
    <Display(Name:="None")> None = SByte.MaxValue

    ''' <summary>
    ''' A Critical Failure of the "Application".
    ''' Full shut-down of the appplication occurred.
    ''' </summary>
    <Display(Name:="Critical")> Critical = 10

    ''' <summary>
    ''' Something fatal occured whereupon an "Application" should terminate operations immediately.
    ''' </summary>
    <Display(Name:="Error")> [Error] = 9

    ''' <summary>
    ''' Non-Fatal Issues whereby the "Application" can usually still run but some features may fail.
    ''' </summary>
    <Display(Name:="Warning")> Warning = 8

    ''' <summary>
    ''' Not a warning for any sort of technical or logical failure, but it is a 
    ''' message that recommends any necessary actions a system user could take in
    ''' order to change beneficial changes to code execution via user-enacted manual changes.
    ''' Most recommendations should be manually user-enacted as they will alter the functioning 
    ''' of a program. However, some clerical recommendations may be automatically-applied, 
    ''' depending on the design of the programmers. If the system automatically applies recommendations, 
    ''' then those recommendations will likely be considered "Information" rather than "Recommendations".
    ''' </summary>
    <Display(Name:="Recommendation")> Recommendation = 7

    ''' <summary>
    ''' The default minimum level of all entries to a system's log - To log pure-information.
    ''' </summary>
    <Display(Name:="Information")> Information = 6

    ''' <summary>
    ''' Messages that deliver information regarding what an application/class
    ''' instance has started doing.
    ''' Things that would start/initialize resources like file systems, database connections,
    ''' input/output devices, sockets, threads, etc.
    ''' Ordinarily, you will want this by default. It is the highest level of verbosity
    ''' that's pretty quiet. You don't want to configure this as your default level
    ''' if you expect the poor soul who's running your app to tell you what's going on.
    ''' </summary>
    <Display(Name:="Start")> Start = 5

    ''' <summary>
    ''' All "Stop" events.
    ''' </summary>
    <Display(Name:="Stop")> [Stop] = 4

    ''' <summary>
    ''' All "Suspend" events.
    ''' </summary>
    <Display(Name:="Suspend")> Suspend = 3

    ''' <summary>
    ''' All "Resume" events.
    ''' </summary>
    <Display(Name:="Resume")> [Resume] = 2

    ''' <summary>
    ''' Would be for information that is diagnostically helpful
    ''' to you, the developer, or to qualified OEM field service engineers, 
    ''' but is more information than the average system administrator or
    ''' sophisticated user would know what to do with.
    ''' Entering and exiting of significant methods/functions and their parameters 
    ''' (why enter/exit) and return values fall in here. I don't recommend logging
    ''' variable assignment, unless you really need to see these when tracing a bug
    ''' through the code.
    ''' </summary>
    <Display(Name:="Verbose")> Verbose = 1

    ''' <summary>
    ''' Not actually a class of information.
    ''' A way of identifying thread IDs against a Log Entry.
    ''' </summary>
    <Display(Name:="Task")> Task = 0

    ''' <summary>
    ''' The minimum of the SByte data type! The default level of all logs to log everything!
    ''' </summary>
    <Display(Name:="All")> All = SByte.MinValue
End Enum
