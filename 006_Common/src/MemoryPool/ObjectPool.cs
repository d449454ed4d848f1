using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Threading;
using static Common.Util.UtilFuncs;

namespace Common.MemoryPool;

/// <summary>
/// <para>This object pool is a generic implementation which is thread safe; that is, if multiple threads are operating
/// on a single instance, then correct behavior is guaranteed.  It has three main features:  (1) reusing objects rather
/// than creating new objects; (2) limiting the allowed number of objects in the pool; and (3) generating new instances lazily,
/// i.e., only when a request comes in and there are no more free objects to provide.</para>
/// <para>See also notes about feature interaction at the <see cref="GetObject"/> method and the
/// constructors.</para>
/// </summary>
/// <typeparam name="T">The type of object in the pool.  This type must be a reference type.</typeparam>
public class ObjectPool<T> where T : class
{
    private int _maxSize;
    /// <summary>
    /// <para>This property gets or sets the maximum number of objects which can be stored in the object pool.  After the pool
    /// contains this number of objects, any objects returned to the pool for reuse will be dropped; they will not be
    /// added to the pool.</para>
    /// </summary>
    public int MaxAllowableDepth
    {
        // This is read without a lock or barrier, so a reader may briefly see the old value after
        // another thread sets it.
        get => _maxSize;
        // Interlocked.Exchange publishes the new limit atomically without taking the queue lock. A
        // lower limit never removes objects already queued; it only refuses further returns until
        // Depth falls below it. This setter applies none of the constructors' checks, so zero or
        // negative values are accepted here and make every later return fail.
        set => Interlocked.Exchange(ref _maxSize, value);
    }

    private int _largest;
    /// <summary>
    /// <para>This property returns the maximum depth which the pool has achieved.  It can be useful
    /// as a diagnotic tool.  It will also always be less than or equal to the <see cref="MaxAllowableDepth"/>.</para>
    /// </summary>
    public int MaxAchievedDepth => _largest;

    private Queue<T> _available;

    /// <summary>
    /// <para>This method is used to fetch an object from the pool.  It is thread safe.</para>
    /// <para>If a instance which was previously returned to the pool exists, then this method returns that instance.  Otherwise
    /// this method uses the generator stored in the <see cref="Generator"/> property to create a new instance.</para>
    /// <para>As much as possible, this class tries to act as a "lazy pool generator"; it will only create new instances
    /// when no unused instance is available from the pool.</para>
    /// <para>If an object was created, then the <paramref name="genInvoked"/> parameter will be
    /// set <c>true</c> and otherwise it will be set to <c>false</c>.</para>
    /// </summary>
    /// <param name="genInvoked">This parameter is assigned <c>true</c> if the <see cref="Generator"/> property was called by this
    /// method to create a new instance of <typeparamref name="T"/>.  If it is assigned <c>false</c>, then an instance previously
    /// returned to the pool was obtained.</param>
    /// <returns>An object of type <typeparamref name="T"/>.</returns>
    public T GetObject([Optional, DefaultParameterValue(false)] ref bool genInvoked) => GetObject(_generator, ref genInvoked);

    /// <summary>
    /// <para>This overload of the <see cref="GetObject"/> method allows the caller to supply a generator to use,
    /// which will override the pool's default generator supplied in the delegate at construction time.  Like
    /// the other <see cref="GetObject"/> overload, this method is thread safe.</para>
    /// <para>If a instance which was previously returned to the pool exists, then this method returns that instance.  Otherwise
    /// this method uses the supplied generator parameter to create a new instance.</para>
    /// <para>As much as possible, this class tries to act as a "lazy pool generator"; it will only create new instances
    /// when no unused instance is available from the pool.</para>
    /// <para>If an object was created, then the genInvoked parameter will be
    /// set <c>true</c> and otherwise it will be set to <c>false</c>.</para>
    /// </summary>
    /// <param name="gen">The <see cref="IGenerator"/> generator to use, overriding the one supplied to the constructor.</param>
    /// <param name="genInvoked">This parameter is assigned <c>true</c> if the <see cref="IGenerator"/> generator supplied was called by this
    /// method to create a new instance of <typeparamref name="T"/>.  If it is returned
    /// as <c>false</c>, then an instance previously returned to the pool was obtained.</param>
    /// <returns>An object of type <typeparamref name="T"/>.</returns>
    public T GetObject(IGenerator gen, [Optional, DefaultParameterValue(false)] ref bool genInvoked)
    {
        // The queue itself is the lock object, and every method that touches it locks on it. The
        // field is assigned only in the constructors, so the lock target never changes while the
        // pool is in use.
        lock (_available)
        {
            if (_available.Count > 0)
            {
                // This is set only on the reuse path. On the creation path it is set by
                // CreateNewObject, so it is assigned on both routes.
                genInvoked = false;
                // The queue hands out the longest-idle instance first.
                return _available.Dequeue();
            }
        }
        // The generator runs outside the lock, so concurrent callers facing an empty pool may each
        // create a new instance at the same time. A generator shared across threads therefore has
        // to be safe to call concurrently.
        return CreateNewObject(gen, ref genInvoked);
    }

    /// <summary>
    /// This is assigned only in the constructors, which reject null, so it is non-null for the life
    /// of the pool despite the nullable annotation.
    /// </summary>
    private IGenerator? _generator;
    /// <summary>
    /// <para>This property returns the underlying generator which the pool will use to generate new instances
    /// as required.</para>
    /// </summary>
    public IGenerator? Generator => _generator;

    /// <summary>
    /// Null is allowed here. DiscardObject and Flush then fall back to dropping instances for the
    /// garbage collector.
    /// </summary>
    private IDestructor? _destructor;
    /// <summary>
    /// <para>This property gets the underlying destructor which the pool will use to destroy instances which it is unable
    /// to reuse, either because it is already full or because more instances are being discarded than can be returned
    /// to the pool.</para>
    /// </summary>
    public IDestructor? Destructor => _destructor;

    /// <summary>
    /// <para>This method is the same as the <see cref="DiscardObject(T, IDestructor?)"/> method except that this
    /// object pool instance's defined default destructor is used.</para>
    /// </summary>
    /// <param name="t">The instance of <typeparamref name="T"/> to add to the pool.</param>
    /// <returns>The Boolean <c>true</c> if the object has been added to the pool, otherwise <c>false</c>.</returns>
    public bool DiscardObject(T t) => DiscardObject(t, _destructor);

    /// <summary>
    /// <para>This method is used to "return" an instance of type <typeparamref name="T"/> to a pool rather than
    /// discard it.  It is also used to fill up a pool with initial values if new instances are created automatically.
    /// The method returns <c>true</c> if the <typeparamref name="T"/> instance is added to the pool and <c>false</c>
    /// otherwise.  It is also thread safe.</para>
    /// <para>If a <paramref name="dstor"/> destructor is supplied, then it will be used if the object cannot
    /// be added to the pool, which will generally happen only if the pool is already full.  In this case, the
    /// <see cref="IDestructor.Destroy(T)"/> method will be called on the supplied instance.</para>
    /// </summary>
    /// <param name="t">The instance of <typeparamref name="T"/> to return to the pool.</param>
    /// <param name="dstor">An optional destructor instance, which will destroy the <typeparamref name="T"/> instance supplied if this
    /// method returns <c>false</c> because the pool is already full.  If no destructor instance is supplied, then the default
    /// destructor instance supplied at construction time will be used; if that doesn't exist either, then nothing will happen
    /// if the pool cannot or will not take any more <typeparamref name="T"/> instances.</param>
    /// <returns>The Boolean <c>true</c> if the object was taken into the pool, otherwise <c>false</c>.</returns>
    public bool DiscardObject(T t, IDestructor? dstor)
    {
        lock (_available)
        {
            // This is the only cap on growth, and it is checked and followed by the enqueue inside
            // one lock. That way two threads cannot both see room for the last slot. With _maxSize
            // 4 and Count 4, the object is refused and the call returns false.
            if (_available.Count < _maxSize)
            {
                _available.Enqueue(t);
                // This runs under the same lock as the enqueue, so the high-water mark matches a
                // count that was actually reached. Lowering MaxAllowableDepth later leaves this
                // value unchanged.
                _largest = Math.Max(_largest, _available.Count);
                return true;
            }
        }
        // Destroy is called outside the lock so a slow or throwing destructor cannot hold up other
        // threads. By this point the object was never queued, so no other caller can receive it.
        // If dstor is null, the object is simply dropped and the call still returns false.
        dstor?.Destroy(t);
        return false;
    }

    /// <summary>
    /// <para>This property gets the current depth of the pool, i.e., how many unused instances
    /// it currently contains.  It is generally useful only for debugging purposes.</para>
    /// </summary>
    public int Depth
    {
        get
        {
            lock (_available)
            {
                return _available.Count;
            }
        }
    }

    /// <summary>
    /// <para>This method is the same as the <see cref="Flush(IDestructor?)"/> method except
    /// that this pool instance's own destructor, stored in <see cref="Destructor"/>, will be used
    /// to destroy the instances.</para>
    /// </summary>
    public void Flush() => Flush(_destructor);

    /// <summary>
    /// <para>This method will remove all free instances of <typeparamref name="T"/> from the pool and then
    /// optionally destroy them.  If the supplied destructor <paramref name="dstor"/> is <c>null</c>, then
    /// the instances are destroyed by dropping them and allowing the garbage collector to destroy them.
    /// Otherwise, the method <see cref="IDestructor.Destroy(T)"/> is called on each instance in the pool at
    /// the time that this method has been called.</para>
    /// </summary>
    /// <param name="dstor">An optional destructor, which may be supplied ad hoc.  If this instance is supplied then
    /// the pool's default destructor instance, if it has one, will not be used; otherwise, it will be used.  If
    /// neither a destructor is supplied nor is one in the pool, then the objects are merely dropped from the
    /// pool and allowed to be garbage collected.</param>
    public void Flush(IDestructor? dstor)
    {
        lock (_available)
        {
            if (dstor != null)
            {
                // The queue is drained one item at a time while the lock is held, so a throwing
                // Destroy stops the loop. The items not yet dequeued stay in the pool. Other
                // threads block for the whole drain.
                while (_available.Count > 0)
                {
                    var t = _available.Dequeue();
                    dstor.Destroy(t);
                }
            }
            else
            {
                // With no destructor there is nothing to call per item, so the queue is emptied in
                // one step. _largest is not reset by either branch.
                _available.Clear();
            }
        }
    }

    /// <summary>
    /// This method is the same as the <see cref="CreateNewObject(IGenerator, ref bool)"/> method except
    /// that the pool's default generator will be used.
    /// </summary>
    /// <param name="genInvoked">This parameter is set <c>true</c> if a new <typeparamref name="T"/> instance is created and
    /// <c>false</c> otherwise.</param>
    /// <returns>A new instance of <typeparamref name="T"/>.</returns>
    protected T CreateNewObject(ref bool genInvoked) => CreateNewObject(_generator, ref genInvoked);

    /// <summary>
    /// <para>This method creates a new instance of <typeparamref name="T"/> using the supplied generator instances
    /// <paramref name="gen"/>.  The method is re-entrant and thread safe.</para>
    /// </summary>
    /// <param name="gen">The <see cref="IGenerator"/> to use to create the new instance.</param>
    /// <param name="genInvoked">This variable will always be set <c>true</c>, indicating that a new instance was created.</param>
    /// <returns>The new instance, of type <typeparamref name="T"/>.</returns>
    protected T CreateNewObject(IGenerator gen, ref bool genInvoked)
    {
        // This is set before Generate runs, so it is already true even if the generator throws or
        // returns null.
        genInvoked = true;
        // NullGenerator returns null here, so pools built with it hand out null once they are
        // empty.
        return gen.Generate();
    }

    /// <summary>
    /// <para>This interface defines the methods which all generators must implement.</para>
    /// </summary>
    public interface IGenerator
    {
        /// <summary>
        /// <para>This method must create and return a new instance of type <typeparamref name="T"/>.</para>
        /// </summary>
        /// <returns>A new instance of <typeparamref name="T"/>.</returns>
        /// <exception cref="NotImplementedException">This exception should be thrown by an implementation
        /// of the <see cref="IGenerator"/> interface for which this method is inappropriate.  Logically the
        /// method should not be called to generate a new instance for such a generator; if it is,
        /// then the exception is thrown in an attempt to debug the code.</exception>
        T Generate();
    }

    /// <summary>
    /// <para>This interface can be implemented by classes, structures, or delegates; they are
    /// used by the object pool to destroy instances of type <typeparamref name="T"/> which are 
    /// being discarded.</para>
    /// </summary>
    public interface IDestructor
    {
        /// <summary>
        /// <para>This method must destroy the supplied instance <paramref name="item"/> of
        /// type <typeparamref name="T"/> as cleanly as possible.  It may throw an exception
        /// if the destruction fails, but should not terminate the application or require the 
        /// application to terminate.</para>
        /// </summary>
        /// <param name="item">The item to destroy.</param>
        void Destroy(T item);
    }

    /// <summary>
    /// <para>Use this generator to create a lazy <see cref="ObjectPool{T}"/> which
    /// maintains a maximum number of instances of <typeparamref name="T"/> and which
    /// uses a <see cref="NullGenerator{T}"/> when objects need to be created.</para>
    /// <para>The pool will be initialized with zero instances, so all allocations come at runtime.</para>
    /// </summary>
    /// <param name="maxSize">The most <typeparamref name="T"/> instances this pool can hold at any one time.
    /// If this number of instances are already in the pool and <see cref="DiscardObject(T, IDestructor?)"/> is called 
    /// on another instance, then that instance will be discarded rather than added to the pool.</param>
    /// <param name="destructor">The delegate which will be called to destroy instances of <typeparamref name="T"/> automatically when they need
    /// to be discarded.  This could occur in a number of situations:  the pool is full and an instance of <typeparamref name="T"/> is submitted
    /// to be added, the <see cref="Flush"/> method is called, etc.</param>
    public ObjectPool (int maxSize, UnarySub<T>? destructor=null) : this(maxSize,0,NullGenerator<T>.INSTANCE,(destructor==null)?null:new DelegateDestructor<T>(destructor))
    {}
    /// <summary>
    /// <para>Use this constructor to create a lazy <see cref="ObjectPool{T}"/> which
    /// maintains a maximum number of instances of <typeparamref name="T"/> and which
    /// uses a <see cref="NullGenerator{T}"/> when instances of <typeparamref name="T"/> need to be created.</para>
    /// <para>This constructor allows you to initialise the object pool with a defined number of instances.
    /// The parameter <paramref name="initSize"/> must be less than or equal to <paramref name="maxSize"/>.</para>
    /// </summary>
    /// <param name="maxSize">The most <typeparamref name="T"/> instances this pool can hold at any one time.
    /// If this number of instances are already in the pool and <see cref="DiscardObject(T, IDestructor?)"/> is called on another instance, then that instance will be discarded rather
    /// than added to the pool.</param>
    /// <param name="initSize">The initial number of instances to populate the pool.</param>
    /// <param name="destructor">The delegate which will be called to destroy instances of <typeparamref name="T"/> automatically when they need
    /// to be discarded.  This could occur in a number of situations:  the pool is full and an instance of <typeparamref name="T"/> is submitted
    /// to be added, the <see cref="Flush"/> method is called, etc.  If the method discarding instances needs a destructor but was not
    /// provided one, then the default destructor supplied here will be used.</param>
    public ObjectPool (int maxSize, int initSize, UnarySub<T>? destructor=null) : this(maxSize,initSize,NullGenerator<T>.INSTANCE,(destructor==null)?null:new DelegateDestructor<T>(destructor))
    {}

    /// <summary>
    /// <para>Use this generator to create a lazy <see cref="ObjectPool{T}"/> which
    /// maintains a maximum number of instances of <typeparamref name="T"/> and which
    /// delegates the instance generation to the supplied generator function/method of type <see cref="NullaryFunction{T}"/>.</para>
    /// </summary>
    /// <param name="maxSize">The most <typeparamref name="T"/> instances this pool can hold at any one time.
    /// If this number of instances are already in the pool and <see cref="DiscardObject(T, IDestructor?)"/> is called on another instance, then 
    /// that instance will be discarded rather than added to the pool.</param>
    /// <param name="tGen">The <see cref="NullaryFunction{T}"/> function/method delegate which will be called to create new instances if one or more are requested and the pool
    /// is empty.</param>
    /// <param name="destructor">The delegate which will be called to destroy instances of <typeparamref name="T"/> automatically when they need
    /// to be discarded.  This could occur in a number of situations:  the pool is full and an instance of <typeparamref name="T"/> is submitted
    /// to be added, the <see cref="Flush"/> method is called, etc.</param>
    public ObjectPool (int maxSize, NullaryFunction<T> tGen, UnarySub<T>? destructor=null) : this(maxSize,0,new DelegateGenerator<T>(tGen),destructor==null?null:new DelegateDestructor<T>(destructor))
    {}
    /// <summary>
    /// <para>Use this constructor to create a lazy <see cref="ObjectPool{T}"/> which
    /// maintains a maximum number of instances of <typeparamref name="T"/> and which
    /// delegates the instance generation to the supplied generator function/method of type <see cref="NullaryFunction{T}"/>.</para>
    /// <para>This constructor allows you to initialise the object pool with a defined number of instances.
    /// The parameter <paramref name="initSize"/> must be less than or equal to <paramref name="maxSize"/>.</para>
    /// </summary>
    /// <param name="maxSize">The most <typeparamref name="T"/> instances this pool can hold at any one time.
    /// If this number of instances are already in the pool and <see cref="DiscardObject(T, IDestructor?)"/> is called on another instance, then 
    /// that instance will be discarded rather than added to the pool.</param>
    /// <param name="tGen">The <see cref="NullaryFunction{T}"/> function/method delegate which will be called to create new instances if one or more are requested and the pool
    /// is empty.</param>
    /// <param name="initSize">The initial number of instances to populate the pool.</param>
    /// <param name="destructor">The delegate which will be called to destroy instances of <typeparamref name="T"/> automatically when they need
    /// to be discarded.  This could occur in a number of situations:  the pool is full and an instance of <typeparamref name="T"/> is submitted
    /// to be added, the <see cref="Flush"/> method is called, etc.  If the method discarding instances needs a destructor but was not
    /// provided one, then the default destructor supplied here will be used.</param>
    public ObjectPool (int maxSize, int initSize, NullaryFunction<T> tGen, UnarySub<T>? destructor=null) : this(maxSize, initSize, new DelegateGenerator<T>(tGen), destructor==null?null:new DelegateDestructor<T>(destructor))
    { }
    /// <summary>
    /// <para>Use this constructor to create a lazy <see cref="ObjectPool{T}"/> which
    /// maintains a maximum number of instances of <typeparamref name="T"/>, which
    /// is initially filled with the supplied instances and which delegates the
    /// instance generation to the supplied generator function/method of type <see cref="NullaryFunction{T}"/>.</para>
    /// </summary>
    /// <param name="maxSize">The most <typeparamref name="T"/> instances this pool can hold at any one time.</param>
    /// <param name="initObjs">The <typeparamref name="T"/> instances to add to the pool to begin with.</param>
    /// <param name="tGen">The <see cref="NullaryFunction{T}"/> function/method delegate which will be called to create new instances if one or more are requested and the pool
    /// is empty.</param>
    /// <param name="destructor">The delegate which will be called to destroy instances of <typeparamref name="T"/> automatically when they need
    /// to be discarded.</param>
    public ObjectPool (int maxSize, T[] initObjs, NullaryFunction<T> tGen, UnarySub<T>? destructor=null) : this(maxSize, initObjs, new DelegateGenerator<T>(tGen), destructor==null?null:new DelegateDestructor<T>(destructor))
    { }
    /// <summary>
    /// <para>Use this generator to create a lazy <see cref="ObjectPool{T}"/> which
    /// maintains a maximum number of instances of <typeparamref name="T"/> and which
    /// requires client code to call <see cref="DiscardObject(T, IDestructor?)"/> to initialize the pool.  Since <see cref="DiscardObject(T, IDestructor?)"/> 
    /// doesn't allocate new objects itself, this pool simply starts out with no instances of <typeparamref name="T"/> and will not 
    /// invoke <see cref="CreateNewObject(ref bool)"/> on its own, that is, with the single instance generator constructor overload.</para>
    /// <para>The pool will be initialized with no instances, and will only have a maximum size
    /// defined.  It must be filled by discarding instances into the pool using <see cref="DiscardObject(T, IDestructor?)"/>.</para>
    /// </summary>
    /// <param name="maxSize">The most <typeparamref name="T"/> instances this pool can hold at any one time.
    /// If this number of instances are already in the pool and <see cref="DiscardObject(T, IDestructor?)"/> is called 
    /// on another instance, then that instance will be discarded rather than added to the pool.</param>
    /// <param name="destructor">The delegate which will be called to destroy instances of <typeparamref name="T"/> automatically when they need
    /// to be discarded.  This could occur in a number of situations:  the pool is full and an instance of <typeparamref name="T"/> is submitted
    /// to be added, the <see cref="Flush"/> method is called, etc.</param>
    public ObjectPool (int maxSize, IGenerator tGen, IDestructor? destructor=null) : this(maxSize,0,tGen,destructor)
    {}
    /// <summary>
    /// <para>Use this constructor to create a lazy <see cref="ObjectPool{T}"/> which
    /// maintains a maximum number of instances of <typeparamref name="T"/> and which
    /// invokes the supplied generator delegate/functor to create new instances when
    /// they are needed.
    /// </para>
    /// <para>This constructor allows you to initialise the object pool with a defined number of instances.
    /// The parameter <paramref name="initSize"/> must be less than or equal to <paramref name="maxSize"/>.</para>
    /// </summary>
    /// <param name="maxSize">The most <typeparamref name="T"/> instances this pool can hold at any one time.
    /// If this number of instances are already in the pool and <see cref="DiscardObject(T, IDestructor?)"/> is called on another instance, then
    /// that instance will be discarded rather than added to the pool.</param>
    /// <param name="tGen">The generator delegate/functor which will be invoked to create new instances when the pool needs them.</param>
    /// <param name="initSize">The initial number of instances to populate the pool.</param>
    /// <param name="destructor">The delegate which will be called to destroy instances of <typeparamref name="T"/> automatically when they need
    /// to be discarded.  This could occur in a number of situations:  the pool is full and an instance of <typeparamref name="T"/> is submitted
    /// to be added, the <see cref="Flush"/> method is called, etc.  If the method discarding instances needs a destructor but was not
    /// provided one, then the default destructor supplied here will be used.</param>
    public ObjectPool (int maxSize, int initSize, IGenerator tGen, IDestructor? destructor=null)
    {
        // Minimum size of maxSize is 1, so that all pools will be capable of storing at least one object.
        // Statistically this should speed up performance anyway, since a method generally calls another and
        // another as nested routines return.
        if (maxSize<=0)
            throw new ArgumentException ("The max allowable size of a memory pool must be greater than 0");
        // These checks run before any field is set, so a rejected argument leaves no partly built
        // pool behind.
        if (initSize<0)
            throw new ArgumentException ("The initial size of a memory pool must be greater than or equal to 0.");
        if (initSize>maxSize)
            throw new ArgumentException ("The initial size of a memory pool must be less than or equal to the max allowable size.");
        if (tGen==null)
            throw new ArgumentException ("The generator supplied to an object pool cannot be nothing.");
        _maxSize = maxSize;
        // The queue is given room for _maxSize items up front, which is the most it can ever hold,
        // so it never has to grow.
        _available = new Queue<T>(_maxSize);
        _generator = tGen;
        _destructor = destructor;
        // Populate the pool with a specified number of initial objects.
        for (int i=0; i<initSize; i++)
            _available.Enqueue (_generator.Generate());
        // The initial fill bypasses DiscardObject, so the high-water mark is set here. With
        // initSize 3 it starts at 3.
        _largest = _available.Count;
    }
    /// <summary>
    /// <para>Use this constructor to create a lazy <see cref="ObjectPool{T}"/> which
    /// maintains a maximum number of instances of <typeparamref name="T"/> and which
    /// allows you to create an initial pool by supplying already prepared objects.
    /// The number of supplied objects must be less than or equal to <paramref name="maxSize"/>.</para>
    /// </summary>
    /// <param name="maxSize">The most <typeparamref name="T"/> instances this pool can hold at any one time.
    /// If this number of instances are already in the pool and 
    /// <see cref="DiscardObject(T, IDestructor?)"/> is called on another instance, then 
    /// that instance will be discarded rather than added to the pool.</param>
    /// <param name="initObjs">The <typeparamref name="T"/> instances to add to the pool to begin with.</param>
    /// <param name="tGen">The <see cref="IGenerator"/> delegate/functor to create new instances if one or more are requested and the pool
    /// is empty.</param>
    /// <param name="destructor">The delegate which will be called to destroy instances of <typeparamref name="T"/> automatically when they need
    /// to be discarded.  This could occur in a number of situations:  the pool is full and an instance of <typeparamref name="T"/> is submitted
    /// to be added, the <see cref="Flush"/> method is called, etc.</param>
    public ObjectPool (int maxSize, T[] initObjs, IGenerator tGen, IDestructor? destructor=null)
    {
        // As with the prior constructor overload, the maximum size must be one or larger.
        if (maxSize<1)
            throw new ArgumentException ("The max size of a memory pool must be greater than 0");
        // initObjs is dereferenced here, so a null array throws NullReferenceException rather than
        // ArgumentException.
        if (initObjs.Length>maxSize)
            throw new ArgumentException ("The initial size of a memory pool must be less than or equal to the max size.");
        if (tGen == null)
            throw new ArgumentException ("The generator supplied to an object pool cannot be nothing.");
        _maxSize = maxSize;
        _available = new Queue<T>(_maxSize);
        _generator = tGen;
        _destructor = destructor;
        // Populate the pool with the supplied objects.
        foreach (T t in initObjs)
        {
            // Each supplied object goes through the same capacity check as a later return, and the
            // length check above keeps every one within _maxSize. _largest is raised here by
            // DiscardObject, so this constructor needs no separate assignment.
            _ = DiscardObject (t);
        }
    }
}
