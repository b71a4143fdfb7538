/*
 * Saves a search's current state and step list so that Restore can switch back to them later,
 * keeping the replaced state for one Undo.
 */
using System.Collections.Generic;

internal sealed class SearchSnapshot
{
    private FlaggedCloneable saved;
    private FlaggedCloneable backup;
    private IList<ElementContext> savedSteps;
    private IList<ElementContext> backupSteps;
    /// <summary>
    /// Works once per Save, because clearing the saved state makes a second call return false. The
    /// cost is reset from the restored state's code.
    /// </summary>
    public bool Restore(PlacementSearch search) {
        bool restored=false;
        if(saved != null)
        {
            backup=search.Current;
            search.Current=saved;
            search.CurrentCost=saved.GetCode();
            backupSteps=new List<ElementContext>(search.RecordedSteps);
            search.RecordedSteps=savedSteps;
            savedSteps=null;
            saved=null;
            restored=true;
        }
        return restored;
    }
    public bool Undo(PlacementSearch search) {
        if(backup != null)
        {
            search.Current=backup;
            search.CurrentCost=backup.GetCode();
            search.RecordedSteps=backupSteps;
            backup=null;
            backupSteps=null;
            return true;
        }
        return false;
    }
    public SearchSnapshot Save(PlacementSearch search) {
        saved=search.Current;
        // Copies the steps so that later recording into the search does not alter the snapshot.
        savedSteps=new List<ElementContext>(search.RecordedSteps);
        return this;
    }
}
