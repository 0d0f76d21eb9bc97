/*
 * Instance returns one lazily created WorkflowApprover shared by all callers; the holder class has
 * only a private constructor.
 */
using System;
using SELVINIA.Common.Model;

namespace SELVINIA.Common.Singletons
{
    public sealed class WorkflowApproverSigleton
    {
        public static WorkflowApprover Instance { get { return lazy.Value; } }

        private WorkflowApproverSigleton() { }

        private static readonly Lazy<WorkflowApprover> lazy = new Lazy<WorkflowApprover>(() => new WorkflowApprover());
    }
}
