using System.Linq; ///We need linq for enumerable counting
using System.Threading; ///Needed for the locks
using System.Threading.Tasks; ///Needed for parallel execution

namespace Common.Threading {
	///<summary>Class that cannot be extened, and offers general robust locking based functions</summary>
	public sealed class UtilFuncs {
		///<summary>Helper function that performs a simple reader lock access to memory</summary>
		public static T SimpleThreadingGet<T>(ReaderWriterLockSlim rwLock, T memData) {
			rwLock.EnterReadLock();
			// The finally block releases the read lock even if returning the value throws.
			try { return memData; } finally { rwLock.ExitReadLock(); }
		}

		///<summary>Helper function that performs a simple writer lock set to memory</summary>
		public static void SimpleThreadingSet<T>(ReaderWriterLockSlim rwLock, ref T memData, T newVal) {
			rwLock.EnterWriteLock();
			memData = newVal;
			rwLock.ExitWriteLock();
		}

		///<summary>Helper function that performs a reader lock on a variable group</summary>
		public static void ReadLockAll(int milliSecs, params ReaderWriterLockSlim[] rwLocks) {
			// Locks are entered in array order. Passing the same order from every caller keeps two
			// threads from each holding a lock the other needs.
			for (int i = 0; i < rwLocks.Length; i++) {
				if (!rwLocks[i].TryEnterReadLock(milliSecs)) {
					for (int j = i - 1; j >= 0; j--) { rwLocks[j].ExitReadLock(); }
					throw new System.TimeoutException("A read lock could not be entered in the given time.");
				}
			}
		}
		///<summary>Helper function that performs a reader lock on a variable group</summary>
		public static void ReadLockAll(params ReaderWriterLockSlim[] rwLocks) => ReadLockAll(-1, rwLocks);
		///<summary>Helper function that performs a reader unlock on a variable group</summary>
		public static void ReadUnlockAll(params ReaderWriterLockSlim[] rwLocks) {
			// Unlocking goes through the same array order. Each lock must already be read-held by
			// this thread.
			foreach (ReaderWriterLockSlim rwl in rwLocks) { rwl.ExitReadLock(); }
		}


		///<summary>Helper function that performs a reader lock on a group</summary>
		public static bool ReadLockAll<T>(int milliSecs, params ReadWriteLockable<T>[] rwLocks) {
			bool retVal = new bool();
			for (int i = 0; i < rwLocks.Length; i++) {
				try { rwLocks[i].AcquireReaderLock(milliSecs); }
				catch (System.TimeoutException) {
					for (int j = i - 1; j >= 0; j--) { rwLocks[j].ExitReadLock(); }
					throw;
				}
			}
			return retVal;
		}
		///<summary>Helper function that performs a reader lock on a group</summary>
		public static void ReadLockAll<T>(params ReadWriteLockable<T>[] rwLocks) => ReadLockAll(-1, rwLocks);
		///<summary>Helper function that performs a reader unlock on a variable group</summary>
		public static void ReadUnlockAll<T>(params ReadWriteLockable<T>[] rwLocks) {
			foreach (ReadWriteLockable<T> rwl in rwLocks) { rwl.ExitReadLock(); }
		}


		///<summary>Function that can execute sequential operations in parallel if a certain threshold is reached</summary>
		public static void ExecuteForEach<T>(System.Collections.Generic.IEnumerable<T> vals, System.Action<T> act, int threshold = 500) {
			// Count() walks the whole sequence once, and the loop walks it again. With the default
			// threshold, 499 items run in order on the calling thread, while 500 or more run in
			// parallel with no set order, so act must be thread-safe.
			if (vals.Count() < threshold) { foreach (T val in vals) { act(val); } } 
			else { _ = Parallel.ForEach(vals, (T val) => { act(val); }); }///Run as parrallel func
		}


		/// <summary>
		/// The private constructor stops instances from being created, so only the static helpers
		/// are used.
		/// </summary>
		private UtilFuncs() { }
	}
}
