using System;
using System.Collections.Generic;

namespace Dravitia.AVA.Converter.FromGAEB.ConversionFinalizer
{
    /// <summary>
    /// Work of a GAEB import that can only be done once the whole service specification is read (e.g. a repetition
    /// position whose base position comes later in the file): the readers add it, Finish runs it in that order.
    /// </summary>
    internal class Finalizer
    {
        private readonly List<Action> _actions = new List<Action>();

        internal Finalizer(Project project, Contents.ServiceSpecification serviceSpecification)
        {
            Project = project ?? throw new ArgumentNullException(nameof(project));
            ServiceSpecification = serviceSpecification ?? throw new ArgumentNullException(nameof(serviceSpecification));
        }

        internal Project Project { get; }

        internal Contents.ServiceSpecification ServiceSpecification { get; }

        internal void AddFinishAction(Action action) => _actions.Add(action);

        internal void Finish()
        {
            foreach (var action in _actions)
            {
                action();
            }
            _actions.Clear();
        }
    }
}
