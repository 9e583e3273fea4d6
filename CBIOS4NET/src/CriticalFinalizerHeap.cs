/*
 * Keeps weak references to disposable objects and disposes whichever are still alive when the
 * process exits. The static constructor creates the shared list, Register appends to it,
 * Unregister removes from it, and DisposeAll empties it before disposing, with list changes made
 * under a lock on the list itself. A registration does not keep its object alive, and collected
 * objects are skipped.
 */
using System;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;

namespace CBIOS4NET {
	internal class CriticalFinalizerHeap {
		static CriticalFinalizerHeap() {
			CriticalFinalizerHeap._objects =  new List<WeakReference>(8);
			// As the runtime's atexit callback did: the objects still alive are disposed at exit,
			// while their threads still run, before any finalizer.
			AppDomain.CurrentDomain.ProcessExit += (sender, e) => DisposeAll();
		}


		public static void Register(IDisposable @object) {
			lock (CriticalFinalizerHeap._objects) {
				CriticalFinalizerHeap._objects.Add(new WeakReference(@object));
			}
		}

		public static void Unregister(IDisposable @object) {
			// Removes every entry that refers to the object, duplicates included. It also drops
			// entries whose targets have been collected, because a null Target fails the keep test
			// below.
			if (CriticalFinalizerHeap._objects.Count > 0) {
				Monitor.Enter(CriticalFinalizerHeap._objects);
				try {
					int index = 0;
					while (index < CriticalFinalizerHeap._objects.Count) {
						IDisposable target = CriticalFinalizerHeap._objects[index].Target as IDisposable;
						if (((null != target) && (@object != target))) {
							index++;
						} else {
							CriticalFinalizerHeap._objects.RemoveAt(index);
						}
					}
				}
				finally {
					Monitor.Exit(CriticalFinalizerHeap._objects);
				}
			}
		}

		public static void DisposeAll() {
			if (CriticalFinalizerHeap._objects.Count > 0) {
				WeakReference[] references;
				lock (CriticalFinalizerHeap._objects) {
					references = new WeakReference[CriticalFinalizerHeap._objects.Count];
					CriticalFinalizerHeap._objects.CopyTo(references);
					// The list is cleared inside the lock and disposal happens afterwards. As a
					// result, a second DisposeAll finds nothing and each registration is disposed
					// at most once, and any Unregister called from a Dispose sees an empty list.
					CriticalFinalizerHeap._objects.Clear();
				}
				for (int index = 0; index < references.Length; index++) {
					IDisposable target = references[index].Target as IDisposable;
					if (null != target) {
						target.Dispose();
					}
				}
			}
		}

		// Fields
		private static List<WeakReference> _objects;
	}
}
