/// <summary>
/// Reads and writes public properties by name through reflection, swallowing every exception. A
/// missing or failing property leaves the object unchanged or yields default(T).
/// </summary>
internal static class ReflectionExtensions
{
    public static void SetPropertyValue(this object obj, string name, object value)
    {
        try
        {
            var prop = obj.GetType()
               .GetProperty(name);

            prop?.SetValue(obj, value);
        }
        catch {

        }

    }

    public static void SetTypedProperty<T>(this object obj, string name, T value)
    {
        try
        {
            // The lookup matches on both name and type T, so a property of another type is
            // silently skipped.
            var prop = obj.GetType()
                   .GetProperty(name, typeof(T));

            prop?.SetValue(obj, value);
        }
        catch
        {

        }
    }
    
    public static T GetPropertyValue<T>(this object obj, string name)
    {
        try
        {
            var prop = obj.GetType()
            .GetProperty(name);
            if (prop != null)
            {
                return (T)prop.GetValue(obj);
            }
        }
        catch {

        }

        return default(T);
        
    }
}
