using System;

namespace Common.MemoryPool;

/// <summary>
/// <para>This class is one of the standard available generators for object pools.  It will create
/// new instances of <typeparamref name="T"/> through the class's default constructor.</para>
/// </summary>
/// <typeparam name="T">The type for which instances will be created.  This type must be a class implementing
/// a default constructor.</typeparam>
public class DefaultGenerator<T> : ObjectPool<T>.IGenerator where T : class, new()
{
    /// <summary>
    /// <para>This is the default generator function of in a <see cref="DefaultGenerator{T}"/> instance.  The instanced
    /// object is created by the <c>new</c> keyword on the class's default constructor.</para>
    /// </summary>
    /// <returns>A new instance of type <typeparamref name="T"/>.</returns>
    public T Generate() => new T();
}

/// <summary>
/// <para>This class is a standard available object destructor for object pools.  It wraps an
/// <see cref="Util.UtilFuncs.UnarySub{T}"/> in a <see cref="ObjectPool{T}.IDestructor"/>.</para>
/// </summary>
/// <typeparam name="T">The type of object to destroy.</typeparam>
public class DelegateDestructor<T> : ObjectPool<T>.IDestructor where T : class
{
    /// <summary>
    /// This is set once in the constructor and checked to be non-null there, so Destroy never calls
    /// a null delegate.
    /// </summary>
    private Util.UtilFuncs.UnarySub<T> _del;
    /// <summary>
    /// <para>This method will destroy the supplied <typeparamref name="T"/> instance <paramref name="item"/> by invoking the
    /// delegate supplied to the constructor.</para>
    /// </summary>
    /// <param name="item">The instance to destroy.</param>
    public void Destroy(T item) => _del(item);

    /// <summary>
    /// This constructor initializes the destructor instance with the supplied delegate <paramref name="dtor"/>.
    /// </summary>
    /// <param name="dtor">The UnarySub delegate which will destroy instances of type <typeparamref name="T"/>.</param>
    public DelegateDestructor(Util.UtilFuncs.UnarySub<T> dtor)
    {
        // The field is assigned before the null check. When the check throws, the constructor
        // fails and no usable instance ever escapes.
        _del = dtor;
        if (_del == null)
        {
            throw new ArgumentException("The destructor delegate for a delegate destructor cannot be null.");
        }
    }
}

/// <summary>
/// <para>This class is a standard available generator for object pools; it is
/// an <see cref="ObjectPool{T}.IGenerator"/> which wraps an <see cref="Util.UtilFuncs.NullaryFunction{T}"/>.</para>
/// </summary>
/// <typeparam name="T">The type for which to create instances.</typeparam>
public class DelegateGenerator<T> : ObjectPool<T>.IGenerator where T : class
{
    /// <summary>
    /// This is set once in the constructor and checked to be non-null there, so Generate never
    /// calls a null delegate.
    /// </summary>
    private Util.UtilFuncs.NullaryFunction<T> _del;
    /// <summary>
    /// <para>This method invokes the delegate supplied as a constructor parameter to return new instances.</para>
    /// </summary>
    /// <returns>The new instance obtained by calling the delegate.</returns>
    public T Generate() => _del();
    /// <summary>
    /// <para>This constructor creates a generator using the supplied delegate to create objects of type <typeparamref name="T"/>.</para>
    /// </summary>
    /// <param name="del">The delegate used to generate new instances.</param>
    public DelegateGenerator(Util.UtilFuncs.NullaryFunction<T> del)
    {
        // A null delegate is rejected here rather than surfacing later as a failure inside a
        // pool's GetObject.
        _del = del;
        if (_del == null)
        {
            // ArgumentException is thrown here, the same exception type the pool constructors use
            // for bad arguments.
            throw new ArgumentException("The generator delegate for a delegate generator cannot be null.");
        }
    }
}

/// <summary>
/// <para>This sealed class provides an object pool generator that is only useful for a pool that can never create new objects and for which
/// to attempt to do so indicates a logical error in the code.</para>
/// </summary>
/// <typeparam name="T">The type of object that a pool using this generator is supposed to provide.</typeparam>
public sealed class InvalidGenerator<T> : ObjectPool<T>.IGenerator where T : class
{
    /// <summary>
    /// <para>This method throws a <see cref="NotImplementedException"/> because an <see cref="InvalidGenerator{T}"/> should never
    /// be used to create an instance of <typeparamref name="T"/>.  If it is, then this exception will be thrown in an attempt to
    /// debug the logical condition in code which created the error.</para>
    /// </summary>
    /// <returns>Does not return a value.</returns>
    /// <exception cref="NotImplementedException">This method always throws this exception since it is not meant to be called.</exception>
    public T Generate() => throw new NotImplementedException($"An attempt was made to use an InvalidGenerator to create an instance of a class of type {typeof(T).Name}.  The InvalidGenerator is used for object pools that cannot generate new objects and for which to try to do so is a logical error.");
}

/// <summary>
/// <para>This sealed class provides a null generator for an object pool.  It can have
/// no useful purpose other than as a placeholder, hence it is sealed.  This generator
/// should never be used except as the default for the <see cref="ObjectPool{T}.Generator"/>
/// property of an object pool.</para>
/// </summary>
/// <typeparam name="T">The type of objects that a pool using this generator is supposed to provide.</typeparam>
public sealed class NullGenerator<T> : ObjectPool<T>.IGenerator where T :class
{
    /// <summary>
    /// <para>This is the standard instance of the generator for use everywhere.  It is <c>public static readonly</c>
    /// to make it easy to refer to by colleagues.</para>
    /// </summary>
    public static readonly NullGenerator<T> INSTANCE = new NullGenerator<T>();
    /// <summary>
    /// <para>This method simply returns a value of type <typeparamref name="T"/> that is
    /// <c>null</c> for referential types or has its default value for value types.</para>
    /// </summary>
    /// <returns>The object to generate.</returns>
    public T Generate() => null;
}
