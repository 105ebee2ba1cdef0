/*
 * Gives managed code a view of a native defragmenter's progress through fixed-layout structs and
 * thin pointer wrappers. The native side calls DefragWrapper's public methods with raw struct
 * pointers. Each method, apart from ClearScreen, first calls ReadData and then passes wrapped data
 * to an empty virtual hook that a subclass overrides. Stopping works through a flag in unmanaged
 * memory that both sides can reach.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
namespace HDDObserver.Implementation.DF {
	#region Structs

	/// <summary>
	/// Size matches the 64-bit layout: five ulongs (40) and five ints (20) give 60 bytes, padded to
	/// 64 for the pointers. Adding two pointers (16), four ulongs (32) and three pointers (24)
	/// gives 136.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 136)]
	public unsafe struct ItemStruct {
		public ulong StartTime;
		public ulong CurrentTime;
		public ulong FinishTime;
		public ulong PassedTime;
		public ulong LastMoveTime;
		public int Clusters;
		public int Fragments;
		public int FragmentsCluster;
		public int FragmentsFirstVcn;
		public int FragmentsMoved;
		public ItemStruct*		prev;
		public ItemStruct*		next;
		public ulong		VcnStart;
		public ulong		VcnEnd;
		public ulong		LcnStart;
		public ulong		LcnEnd;
		public char*			FileName;
		public char*			SystemInfo;
		public char*			Flags;
	};

	/// <summary>
	/// Two ulongs plus one pointer give 24 bytes, forming a singly linked list through next.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 24)]
	public unsafe struct FileFragmentsStruct {
		public ulong		Lcn,
						Vcn;
		public FileFragmentsStruct*		next;
	};

	/// <summary>
	/// Size only pads upward: the fields take 64 bytes on 64-bit, and the rest of the 640 is
	/// padding.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 640)]
	public unsafe struct FragmentationDataStruct {
		public int				Step;
		public int				StepsDone,
						StepsTodo,
						LogFile,
						PagingFile,
						BadClusters,
						UnMovable,
						FreeSpace,
						Clusters;
		public ItemStruct*		FirstItem;
		public ItemStruct*		LastItem;
		public ItemStruct*		CurrentItem;
	};

	#endregion
	/// <summary>
	/// Holds the pointer untyped and casts it back on each read, so the wrapper never copies the
	/// native node.
	/// </summary>
	public unsafe class FileFragments {
		public void* nativeList;

		public  FileFragments(FileFragmentsStruct* list) {
			this.nativeList = list;
		}

		public ulong Lcn{
			get{
				return ((FileFragmentsStruct*)nativeList)->Lcn;
			}
		}
	}

	public class Dummy {

	}

	public unsafe class DefragItem{
		void* nativeStruct;
	
		public DefragItem(ItemStruct* item){
			nativeStruct = item;
		}
	}

	public unsafe class DefragData {
		void* nativeStruct;
		public DefragData(FragmentationDataStruct* str) {
			nativeStruct = str;
		}

		public int Step{
			get{
				return ((FragmentationDataStruct*)nativeStruct)->Step;
			}
			
		}
	
	}
	public unsafe partial class DefragWrapper {
		/// <summary>
		/// Set by every constructor call, so it refers to the most recently created wrapper.
		/// </summary>
		static public DefragWrapper Instance;
		public int		stepDone;
		public int		stepTodo;
		public int		step;
		public string	currentItem;
		public string	currentDrive;
		public int		fragmentedClusters;
		public uint		ClustersCount;

		bool			showDebugMessages;
		int				showDebugLevel;
		/// <summary>
		/// Allocated with AllocHGlobal so it has a fixed address. Stop writes 1 to ask for a stop
		/// and treats 2 as the sign that work has ended.
		/// </summary>
		public int	*	running;

		#region Constructor/Destructor
		public DefragWrapper() {
			Instance = this;
			showDebugMessages = false;
			showDebugLevel = 5;
			running = (int*)Marshal.AllocHGlobal(sizeof(int));
			*running = 0;
		}


		/// <summary>
		/// Without wait, this only raises the flag. With wait, t starts at 0, so total never grows
		/// and the loop polls every 100 ms until *running is 2, with no timeout.
		/// </summary>
		public void Stop(bool wait)
		{
			var wait_time = -1;
			if (wait) wait_time = 0; //forever

			if (running != null)
			{
				// Only 0 becomes 1, so a value of 2 already written is not overwritten.
				if (*running == 0) *running = 1;

				int total = 0;
				if (wait_time >= 0)
				{
					for (long t = wait_time; *running != 2;)
					{
						Thread.Sleep(100);
						if (t > 0) total += 100;
						if (total > wait_time) break;
					}
				}
			}
		}
		#endregion

		#region Handle Messages

		public bool ShowDebugMessages {
			get {
				return showDebugMessages;
			}
			set {
				showDebugMessages = value;
			}
		}

		public int ShowDebugLevel {
			get {
				return showDebugLevel;
			}
			set {
				showDebugLevel = value;
			}
		}

		protected virtual void	OnClearScreen(string Message, object[] list) { }
		protected virtual void	OnShowStatus(DefragData data) { }
		protected virtual void	OnShowDebug(int level, DefragItem item, string message, object[] list) { }
		protected virtual void	OnDrawCluster(ulong clusterStart, ulong clusterEnd, int Color) { }
		protected virtual void	OnShowAnalyze(DefragData data, DefragItem item) { }
		protected virtual void	OnShowMove(string item, ulong clusters, ulong fromLocation, ulong toLocation, ulong fromVcn) { }

		public void ClearScreen(char *Message, object[] list) {
			OnClearScreen(new string(Message), list);

		}

		/// <summary>
		/// ReadData runs before each hook, so the hook sees any fields it refreshes.
		/// </summary>
		public void ShowStatus(FragmentationDataStruct *Data) {
			ReadData(Data, null);
			OnShowStatus(new DefragData(Data));
		}


		public void ShowDebug(int Level, ItemStruct *Item, char *Message, object[] list)
		{
			ReadData(null, Item);
			OnShowDebug(Level, new DefragItem(Item), new string(Message), list);
		}

		public void DrawCluster(FragmentationDataStruct *Data, ulong ClusterStart, ulong ClusterEnd, int Color) {
			ReadData(Data, null);
			OnDrawCluster(ClusterStart, ClusterEnd, Color);	
		}

		public void ShowAnalyze(FragmentationDataStruct *Data, ItemStruct *Item) {
			ReadData(Data, Item);
			OnShowAnalyze(new DefragData(Data), new DefragItem(Item));
		}

		public void ShowMove(ItemStruct *Item, ulong Clusters, ulong FromLcn, ulong ToLcn, ulong FromVcn) {
			ReadData(null, Item);
			// Passes the currentItem field as it stands after ReadData, not the Item pointer.
			OnShowMove(currentItem, Clusters, FromLcn, ToLcn, FromVcn);

		}
		#endregion
	}
    
}
