/*
 * Generic tree contracts where each node type is constrained to itself, so its parent and children
 * share its concrete type; views and display state attach to nodes, and movable nodes add
 * reordering of existing children.
 */
using System.Collections.Generic;

namespace dalviVo.DataStructures
{
    /// <summary>
    /// The self-referencing constraint means the Parent and Children members return the
    /// implementing type itself, with no casting needed.
    /// </summary>
    public interface ITreeItem<T> where T : ITreeItem<T>
    {
        T Parent { get; }
        IReadOnlyCollection<T> Children { get; }
        void AddChild(T child);
        void RemoveChild(T child);
        void InsertChild(int index, T child);
        void ReplaceChildAtIndex(int index,T child);
        void ClearChildren();
    }

    public interface ITreeItemView<T> where T : ITreeItem<T> { }

    public interface ITreeItemTextView<T> : ITreeItemView<T> where T : ITreeItem<T>
    {
        string Text { get; set; }
    }

    public interface ITreeItemMovable<T> : ITreeItem<T> where T : ITreeItem<T>
    {
        void MoveChild(T child,int newIndex);
    }

    public interface IItemView
    {
        bool IsExpanded { get; set; }
        bool IsSelected { get; set; }
    }
}
