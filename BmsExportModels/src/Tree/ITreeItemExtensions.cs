/*
 * Extension methods that walk any ITreeItem tree using only Parent and Children. They go upward to
 * the root, depth-first or breadth-first downward, and answer level and sibling-position queries.
 * The traversals are lazy iterators that read a node's Children only when that node is dequeued or
 * popped, so changes to the tree during enumeration show up in nodes not yet expanded.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace BmsExportModels.Tree;

public static class ITreeItemExtensions
{
    /// <summary>
    /// A node without a parent returns itself. The node must not be null, because its Parent is
    /// read at once.
    /// </summary>
    public static T Root<T>(this T node)
    where T : ITreeItem<T>
    {
        var parNode = node;
        while (parNode.Parent != null)
        {
            parNode = parNode.Parent;
        }

        return parNode;
    }

    public static T GetFirstParentOfType<T>(this T node, Type desiredType)
    where T : ITreeItem<T>
    {
        // The walk starts at the node itself, so a node of desiredType returns itself.
        // IsAssignableFrom also matches subclasses and implemented interfaces, and the result is
        // null when no node matches.
        return node.TraverseUpToRoot().FirstOrDefault(x => desiredType.IsAssignableFrom(x.GetType()));
    }

    public static IEnumerable<T> TraverseUpToRoot<T>(this T node)
    where T : ITreeItem<T>
    {
        // For a node two levels below the root this yields three entries: node, parent, root. A
        // null start yields nothing.
        var parNode = node;
        while (parNode != null)
        {
            yield return parNode;
            parNode = parNode.Parent;
        }
    }

    public static IEnumerable<T> TraverseDepth<T>(this T node)
    where T : ITreeItem<T>
    {
        var stack = new Stack<T>();
        stack.Push(node);

        while (stack.Count() > 0)
        {
            var subNode = stack.Pop();

            yield return subNode;
            // Children are pushed in reverse so the first child is popped first, giving pre-order
            // in child order. For root A with children B and C, where B has child D, the order is
            // A, B, D, C.
            foreach (var n in subNode.Children.Reverse())
            {
                stack.Push(n);
            }
        }
    }

    public static IEnumerable<T> TraverseBreadth<T>(this T node)
    where T : ITreeItem<T>
    {
        var queue = new Queue<T>();
        queue.Enqueue(node);

        while (queue.Count() > 0)
        {
            var subNode = queue.Dequeue();

            yield return subNode;
            // For the same tree, with A having B and C and B having D, the order is A, B, C, D.
            foreach (var n in subNode.Children)
            {
                queue.Enqueue(n);
            }
        }
    }

    public static IEnumerable<T> TraverseBreadth<T>(this T node, int maxLevel)
    where T : ITreeItem<T>
    {
        var queue = new Queue<T>();
        queue.Enqueue(node);

        while (queue.Count() > 0)
        {
            var subNode = queue.Dequeue();

            yield return subNode;
            // GetLevel counts from the absolute root, so maxLevel is an absolute depth, and a
            // child deeper than it is skipped with its whole subtree. The start node is always
            // yielded. Starting at A with maxLevel 1 yields A, B, C and skips D at level 2.
            foreach (var n in subNode.Children.Where(c => c.GetLevel() <= maxLevel))
            {
                queue.Enqueue(n);
            }
        }
    }

    public static int GetLevel<T>(this T node)
    where T : ITreeItem<T>
    {
        // The root is level 0, and each ancestor adds one, so D under B under A gives 2.
        var subNode = node.Parent;
        int level = 0;
        while (subNode != null)
        {
            subNode = subNode.Parent;

            level++;
        }

        return level;
    }

    public static bool IsFirstSibling<T>(this T node)
        where T : ITreeItem<T>
    {
        if (node != null && node.Parent != null)
        {
            // A root or a null node gives false. A node that is its parent's only child is both
            // first and last sibling.
            return node.Parent.Children.FirstOrDefault()?.Equals(node) ?? false;
        }
        else
        {
            return false;
        }
    }
    public static bool IsLastSibling<T>(this T node)
        where T : ITreeItem<T>
    {
        if (node != null && node.Parent != null)
        {
            return node.Parent.Children.LastOrDefault()?.Equals(node) ?? false;
        }
        else
        {
            return false;
        }
    }
}
