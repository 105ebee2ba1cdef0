namespace HDDObserver.Implementation.DF {
	public unsafe partial class DefragWrapper {
		/// <summary>
		/// Copies the engine's records into the public fields; either pointer may be null.
		/// </summary>
		void ReadData(FragmentationDataStruct* data, ItemStruct* item) {
			if (data != null) {
				step = data->Step;
				stepDone = data->StepsDone;
				stepTodo = data->StepsTodo;
				ClustersCount = (uint)data->Clusters;
			}
			if (item != null) {
				currentItem = new string(item->FileName);
				fragmentedClusters = item->Clusters;
			}
		}
	}
}
