namespace Quatezo.MedicsElite.BusinessLayer
{
    /// <summary>
    /// A form set up for an entity in the Form Codes; FileName is its report definition.
    /// </summary>
    public class FormCode
    {
        public string Code { get; set; }
        public string Description { get; set; }
        public string FileName { get; set; }
    }
}
