using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SYTAREX.Services {

  public class RecentItemsList {

    private Dictionary<string, object> _items = new Dictionary<string, object>();
    private string _listName = string.Empty;
    private int _maxItems = 10;

    public RecentItemsList(string listName, int maxItems = 10) {
      if (string.IsNullOrEmpty(listName))
        throw new Exception("You must specify a recent items list name.");

      this._listName = listName;
      this._maxItems = maxItems;

      LoadListFromRegistry();
    }

    /// <summary>
    /// Load the list from the registry - called from the constructor
    /// </summary>
    private void LoadListFromRegistry() {
      _items.Clear();

      string json = sytarexRegistry.AppSetting.Load(_listName, string.Empty, "RecentItemsList");
      if (!string.IsNullOrEmpty(json)) {
        // PopulateObject fills the existing dictionary; values come back as JSON-derived objects,
        // not their original types.
        JsonConvert.PopulateObject(json, _items);
      }
    }

    /// <summary>
    /// Save the list to the registry - called when a new item was added/accessed
    /// </summary>
    private void SaveListToRegistry() {
      sytarexRegistry.AppSetting.Save(_listName, JsonConvert.SerializeObject(_items), "RecentItemsList");
    }

    /// <summary>
    /// This method is called whenever an item from the list/history is accessed or whenever a 
    /// new item is aded to the list. If the item exists it's moved to the top of the listj. If
    /// a new item is added it is added to the top of the list.
    /// </summary>
    /// <param name="key"></param>
    /// <param name="data"></param>
    public void AccessItem(string key, object data = null) {

      var items = new Dictionary<string, object>();

      // The accessed key goes first, which moves an existing key to the front and keeps its new
      // data.
      items.Add(key, data);
      foreach (string item in _items.Keys) {
        // The list is trimmed to maxItems here, so a lowered MaxItems takes effect at the next
        // access.
        if (items.Count >= _maxItems) break;

        if (!items.ContainsKey(item))
          items.Add(item, _items[item]);
      }

      _items.Clear();
      _items = items;

      SaveListToRegistry();
    }

    public object GetData(string key) {
      // An unknown key throws KeyNotFoundException.
      return _items[key];
    }

    /// <summary>
    /// Returns an enumerator of items - note the Dictionary type (which
    /// holds key/value pairs) provides its own enumerator, so we don't need to
    /// use an iterator here, but do so nonetheless for hiding the details of the list
    /// and exposing only the items as an property of this class.
    /// </summary>
    public IEnumerable<string> Items {
      get {
        // Keys are listed in insertion order, which is most recent first after AccessItem.
        foreach (string item in _items.Keys) {
          yield return item;
        }
      }
    }

    public int MaxItems {
      get {
        return _maxItems;
      }
      set {
        _maxItems = value;
      }
    }
  }
}
