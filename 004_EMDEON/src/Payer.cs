/*
 * Holds the name, ID, type and last-modified text of one payer. Every field starts as an empty
 * string. GetListOfPayers fills one Payer per payer element, and the LISTPAYORS branch writes each
 * one as a report line.
 */
using System;

class Payer
{
    private string _name = string.Empty;
    private string _id = string.Empty;
    private string _type = string.Empty;
    private string _lastModified = string.Empty;

    public string Name
    {
        get { return _name; }
        set { _name = value; }
    }

    public string ID
    {
        get { return _id; }
        set { _id = value; }
    }

    public string Type
    {
        get { return _type; }
        set { _type = value; }
    }

    public string LastModified
    {
        get { return _lastModified; }
        set { _lastModified = value; }
    }
}
