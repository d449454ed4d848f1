using System.Threading; ///Need for mutex
namespace Common.Threading {
	///<summary>Allows for mutual exclusion between threads(singular lock)</summary>
	public class MutexLockable<T> {
		private T _value;
		private readonly Mutex _valueLock;

		///<summary>Method allows for quick assignment to member</summary>
		public static explicit operator T(MutexLockable<T> rwl) {
			return rwl.Value;
		}


		///<summary>Simple property for locking the value</summary>
		public T Value {
			get {
				// Each access takes and frees the mutex in a try/finally, so an exception never
				// leaves it held.
				_valueLock.WaitOne();
				try {
					return _value;
				} finally {
					_valueLock.ReleaseMutex();
				}
			}
			set {
				_valueLock.WaitOne();
				try {
					_value = value;
				} finally {
					_valueLock.ReleaseMutex();
				}
			}
		}


		///<summary>Acquires a lock in milli seconds</summary>
		///<param name="milliSec">The ammount of milliseconds to wait(-1 waits forever)</param>
		public void AcquireLock(int milliSec = -1) {
			// A mutex belongs to the thread that took it, so ReleaseLock must be called from that
			// same thread.
			if (!_valueLock.WaitOne(milliSec,false)) {
				throw new System.TimeoutException("The lock was not acquired within the given time.");
			}
		}


		///<summary>Unlocks mutex lock</summary>
		public void ReleaseLock() {
			// ReleaseMutex throws if the calling thread does not own the mutex, so call this only
			// after AcquireLock on this thread.
			_valueLock.ReleaseMutex();
		}






		///<summary>Creates a lockable type</summary>
		public MutexLockable() {
			// The mutex is unnamed, so it works only inside this process.
			_valueLock = new Mutex();
		}

		///<summary>Creates a lockable type and initializes the value</summary>
		///<param name="initValue">The value to initalize the memeber variable</param>
		public MutexLockable(T initValue) {
			_valueLock = new Mutex();
			_value = initValue;
		}
	}
}
