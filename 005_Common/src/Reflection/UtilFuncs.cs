/*
 * Static helpers for runtime type tests and reflective construction. IsA decides whether one type
 * counts as another by checking exact identity, then (unless strict) subclassing, then interface
 * implementation, including open generic interfaces. The generic IsA overloads and AreRelated all
 * funnel into it, using a value's runtime type when it is non-null and the static type argument
 * otherwise. GetMethod looks for a public method by name, climbing base types, and the
 * CreateObjectInstance overloads resolve a type and build it through Activator.
 */
using System;
using System.Reflection;

namespace Common.Reflection
{
    public sealed class UtilFuncs
    {
        /// <summary>
        /// The private constructor keeps the class from being instantiated, since every member is
        /// static.
        /// </summary>
        private UtilFuncs()
        {
        }

        public static bool IsA(System.Type isType, System.Type ofType, bool strictType = false)
        {
            if (isType == ofType)
            {
                return true;
            }
            else if (strictType)
            {
                return false;
            }
            else if (isType.IsSubclassOf(ofType))
            {
                return true;
            }
            else
            {
                try
                {
                    // An open generic interface matches any implemented construction of it;
                    // otherwise the interface must be assignable from isType.
                    return ofType.IsGenericTypeDefinition
                        ? Array.Exists(isType.GetInterfaces(), i => i.IsGenericType && i.GetGenericTypeDefinition() == ofType)
                        : ofType.IsInterface && ofType.IsAssignableFrom(isType);
                }
                catch (System.Reflection.AmbiguousMatchException)
                {
                    foreach (System.Type tp in isType.GetInterfaces())
                    {
                        if (string.CompareOrdinal(tp.FullName ?? string.Empty, ofType.FullName ?? string.Empty) == 0)
                        {
                            return true;
                        }
                    }

                    return false;
                }
            }
        }


        public static bool IsA<T>(System.Type ofType, bool strictType = false)
        {
            return IsA(typeof(T), ofType, strictType);
        }


        public static bool IsA<T>(T isItem, System.Type ofType, bool strictType = false)
        {
            // A null item falls back to T; for example IsA<object>("x", typeof(string)) tests
            // string, not object.
            return IsA((isItem == null) ? typeof(T) : isItem.GetType(), ofType, strictType);
        }


        public static bool IsA<T1, T2>(bool strictType = false)
        {
            return IsA(typeof(T1), typeof(T2), strictType);
        }


        public static bool AreRelated(System.Type t1, System.Type t2)
        {
            // Either direction counts, so string and object are related because IsA(string,
            // object) succeeds by subclassing.
            return IsA(t1, t2) || IsA(t2, t1);
        }


        public static bool AreRelated<T1, T2>(T1 o1, T2 o2)
        {
            return AreRelated((o1 == null) ? typeof(T1) : o1.GetType(), (o2 == null) ? typeof(T2) : o2.GetType());
        }


        public static bool AreRelated<T>(T o, System.Type tpe)
        {
            return AreRelated((o == null) ? typeof(T) : o.GetType(), tpe);
        }


        public static bool AreRelated<T>(System.Type tpe, T o)
        {
            return AreRelated(tpe, (o == null) ? typeof(T) : o.GetType());
        }

        public static MethodInfo GetMethod(string methName, Type fromType)
        {
            // Type.GetMethod(string) matches public methods only and throws
            // AmbiguousMatchException if the name is overloaded.
            MethodInfo methinfo = fromType.GetMethod(methName);
            if (methinfo != null)
            {
                return methinfo;
            }
            else
            {
                fromType = fromType.BaseType;
                // Passing object's null BaseType ends the recursion with a null result.
                if (fromType == null)
                {
                    return null;
                }
                else
                {
                    return GetMethod(methName, fromType);
                }
            }
        }

        public static T CreateObjectInstance<T>(string typeName)
        {
            // With throwOnError set to true, an unresolvable name throws instead of yielding null.
            return CreateObjectInstance<T>(Type.GetType(typeName, true));
        }

        public static T CreateObjectInstance<T>(string typeName, params object[] args)
        {
            return CreateObjectInstance<T>(Type.GetType(typeName, true), args);
        }

        public static T CreateObjectInstance<T>(System.Type type)
        {
            // This requires a public parameterless constructor, and the cast throws if the object
            // is not a T.
            return (T)Activator.CreateInstance(type);
        }

        public static T CreateObjectInstance<T>(System.Type type, params object[] args)
        {
            return (T)Activator.CreateInstance(type, args);
        }

        public static T CreateObjectInstance<T>(string typeName, string assmName, params object[] args)
        {
            if (string.IsNullOrEmpty(assmName))
            {
                return CreateObjectInstance<T>(typeName, args);
            }
            else
            {
                // The assembly-qualified path returns an ObjectHandle that Unwrap turns into the
                // object; type-name matching is case-sensitive.
                return (T)Activator.CreateInstance(assmName, typeName, false, BindingFlags.Default, null, args, null, null, null).Unwrap();
            }
        }
    }
}
