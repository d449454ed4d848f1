namespace Common.Reflection
{
    /// <summary>
    /// Lets callers write someType.IsA(ofType, strict) for UtilFuncs.IsA.
    /// </summary>
    public static class TypeExtensions
    {
        public static bool IsA(this System.Type isType, System.Type ofType, bool strictType = false)
        {
            return UtilFuncs.IsA(isType, ofType, strictType);
        }
    }
}
