/*
 * Holds the command-line options; a CommandLine Argument attribute binds each public field to a
 * short switch, and the field initializers are the defaults when a switch is left out.
 */
using CommandLine;
using System;

namespace NeicItsClient
{
  class AppArguments
  {
    [Argument(ArgumentType.AtMostOnce, ShortName = "t", HelpText = "Log detailed trace message")]
    public bool trace = false ;

    [Argument(ArgumentType.AtMostOnce, ShortName = "test", HelpText = "If this goes to the TEST Site. Leave blank for Production ")]
    public bool testorProd = false;

    /// <summary>
    /// The user, pass and msg switches are Required, while the others are AtMostOnce and may appear
    /// once or not at all.
    /// </summary>
    [Argument(ArgumentType.Required, ShortName = "user", HelpText = "User Name=")]
    public string username = "";

    [Argument(ArgumentType.Required, ShortName = "pass", HelpText = "Password=")]
    public string password = "";

    /// <summary>
    /// Any string is accepted here, because the listed codes appear only in the help text.
    /// </summary>
    [Argument(ArgumentType.Required, ShortName = "msg", HelpText = "Message Type (AUT,MCT,MCD,GETMCT,GETMCD,HCT,HCD,GETHCD,X12,AEV,GETAEV,AET,ERA,ERT,ELR,GETELR,ELT,PSO,PSS,GETPSO,GETPSS)= ")]
    public string messagetype = "AUT";

    [Argument(ArgumentType.AtMostOnce, ShortName = "in", HelpText = "Input File Name (For every message type except AUT)")]
    public string inputFilePath = "";

    /// <summary>
    /// When no out switch is given, the relative path neic.out is kept.
    /// </summary>
    [Argument(ArgumentType.AtMostOnce, ShortName = "out", HelpText = "Output File Name (For GET message types)")]
    public string outputFilePath = "neic.out";

    [Argument(ArgumentType.AtMostOnce, ShortName = "log", HelpText = "Log File Name")]
    public string outputLogFilePath = "neicits.log";

    [Argument(ArgumentType.AtMostOnce, ShortName = "payor", HelpText = "If this goes to the TEST Site. Leave blank for Production ")]
    public string payorid = "0";
  }
}
