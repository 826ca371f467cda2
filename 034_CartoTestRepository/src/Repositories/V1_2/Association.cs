namespace CartoTestRepository.Repositories.V1_2 {
	using System;
	using System.Data.Linq;

	/// <summary>
	/// Sets the single end of a one-to-many link on the entities below and keeps the other end's
	/// set and the foreign key in step, as the designer-made setters of the other entities do.
	/// </summary>
	internal static class Association {
		public static void Set<TChild, TParent>(TChild child, ref EntityRef<TParent> reference, TParent value, Func<TParent, EntitySet<TChild>> children, Func<TParent, Guid> id, ref Guid? key)
			where TChild : class where TParent : class {
			TParent previousValue = reference.Entity;
			if (previousValue == value && reference.HasLoadedOrAssignedValue) {
				return;
			}
			if (previousValue != null) {
				reference.Entity = null;
				children(previousValue).Remove(child);
			}
			reference.Entity = value;
			if (value != null) {
				children(value).Add(child);
				key = id(value);
			}
			else {
				key = null;
			}
		}
	}
}
