namespace SAP.LogonControlEx
{
    /// <summary>
    /// Icon type of the ErrorMessageDialog.
    /// </summary>
    public enum BOXT
    {
        STOP,
        INFORMATION,
        QUESTION,
        CON_ERROR
    }
}
