using System; ///Need for serializable attributes
using System.Threading; ///Need for reader writer mutex
using System.Runtime.Serialization; ///Need for serializable memebers/functions

namespace Common.Threading {
	///<summary>Class that allows for flexible control between reading and writing to a variable(concurrent read, single write)</summary>
	[Serializable]
	public class ReadWriteLockable<T> : IDeserializationCallback {
		private T _value;

		///<summary>A reader-writer lock implementation that is intended for use in situations 
		///when resources are commonly read by multiple threads, but are infrequently written to</summary>
		[NonSerialized]
		private ReaderWriterLockSlim _valueLock;





		///<summary>Method allows for quick assignment to member</summary>
		public static explicit operator T(ReadWriteLockable<T> rwl) {
			return rwl.Value;
		}

		///<summary>Simple property for locking the value</summary>
		public T Value {
			// Reads go through a read lock, so many readers can run at once while a writer waits.
			get { _valueLock.EnterReadLock(); try { return _value; } finally { _valueLock.ExitReadLock(); } }
			set { UtilFuncs.SimpleThreadingSet(_valueLock, ref _value, value); }
		}



		///<summary>Acquires a reader lock in the amount time specified</summary>
		///<param name="milliSec">The ammount of milliseconds to wait for tryentry(-1 waits forever)</param>
		public void AcquireReaderLock(int milliSec = -1) {
			// With recursion allowed, the same thread can take the read lock again, and it must
			// exit once for each entry.
			if (!_valueLock.TryEnterReadLock(milliSec)) { throw new TimeoutException("Timed out waiting for the reader lock."); }
		}
		///<summary>Acquires a reader lock in the amount time specified</summary>
		///<param name="waitTime">The ammount of milliseconds to wait for tryentry</param>
		public void AcquireReaderLock(System.TimeSpan waitTime) => AcquireReaderLock((int)waitTime.TotalMilliseconds);
		///<summary>Exits a reader lock </summary>
		public void ExitReadLock() => _valueLock.ExitReadLock();



		///<summary>Acquires a writer lock in the amount time specified</summary>
		///<param name="milliSec">The ammount of milliseconds to wait for tryentry(-1 waits forever)</param>
		public void AcquireWriterLock(int milliSec = -1) {
			if (!_valueLock.TryEnterWriteLock(milliSec)) { throw new TimeoutException("Timed out waiting for the writer lock."); }
		}
		///<summary>Acquires a writer lock in the amount time specified</summary>
		///<param name="waitTime">The ammount of milliseconds to wait for tryentry</param>
		public void AcquireWriterLock(System.TimeSpan waitTime) => AcquireWriterLock((int)waitTime.TotalMilliseconds);
		///<summary>Exits a writer lock </summary>
		public void ReleaseWriterLock() => _valueLock.ExitWriteLock();


		///<summary>Rebuilds the interlocking objects after serialization</summary>
		public virtual void OnDeserialization(object sender) {
			// Deserialization leaves this field null, so a new lock is made with recursion
			// allowed. The null check keeps a lock that already exists.
			if (_valueLock == null) { _valueLock = new ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion); }
		}

		///<summary>Rebuilds the interlocking object</summary>
		public void RebuildLock(bool allowRecursion = true) {
			// This replaces the lock object. Any thread still holding or waiting on the old lock
			// stays with that old object.
			_valueLock = new ReaderWriterLockSlim(allowRecursion == true ? LockRecursionPolicy.SupportsRecursion : LockRecursionPolicy.NoRecursion);
		}

		///<summary>Creates a lockable type where recusion is allowed by default</summary>
		public ReadWriteLockable(bool allowRecursion = true) {
			// The lock has to exist before Value or any Acquire method is used.
			RebuildLock(allowRecursion);
		}

		///<summary>Creates a lockable type where recusion is allowed by default(and initializes the value)</summary>
		///<param name="initValue">The value to initalize the memeber variable</param>
		public ReadWriteLockable(T initValue, bool allowRecursion = true) {
			// The value is set before the lock is created, while no other thread can see this
			// object yet.
			_value = initValue;
			RebuildLock(allowRecursion);
		}

		///<summary>Creates a serializable object</summary>
		public ReadWriteLockable(SerializationInfo info, StreamingContext context) => RebuildLock();
	}
}
