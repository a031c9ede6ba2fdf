/*
 * Base types for interactive jigs, each backed by a native jig object. A jig creates its native
 * counterpart lazily through the abstract CreateImpJig, and each subclass picks the Module1
 * factory that matches it: a DrawJig draws its own graphics, while an EntityJig holds an Entity
 * and updates it. Sampler and, for an EntityJig, Update must be supplied by subclasses. The
 * JigPrompts passed to Sampler are built on first use and tied to this jig.
 */
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.GraphicsInterface;

namespace EvnoTec.ZaldeLix.EditorInput {
	abstract public class Jig {
		// Fields
		private unsafe ZcEdJig* mpJigImp;
		private JigPrompts mJigPrompt;

		abstract unsafe private protected ZcMgJig* CreateImpJig();

		// Methods
		private protected Jig() {
		}

		/// <summary>
		/// The native jig is made on first use, by the kind of jig this is.
		/// </summary>
		unsafe internal ZcEdJig* GetImpObj() {
			// The pointer is cached, so CreateImpJig runs once per jig for as long as it returns a
			// non-null pointer, and every later call returns the same native object.
			if ((this.mpJigImp == null)) {
				this.mpJigImp = (ZcEdJig*) this.CreateImpJig();
			}
			return this.mpJigImp;
		}

		virtual internal protected DynamicDimensionDataCollection GetDynamicDimensionData(double dimScale) {
			// The base jig returns null and so offers no dynamic dimension data unless a subclass
			// overrides this.
			return null;
		}

		abstract internal protected SamplerStatus Sampler(JigPrompts prompts);

		virtual internal protected void OnDimensionValueChanged(DynamicDimensionChangedEventArgs e) {
		}

		// Properties
		internal JigPrompts Prompts {
			get {
				// Built once with this jig as its owner, so each call returns the same JigPrompts
				// instance.
				if ((this.mJigPrompt == null)) {
					this.mJigPrompt = new JigPrompts(this);
				}
				return this.mJigPrompt;
			}
		}
	}

	abstract public class DrawJig : Jig {
		// Methods
		[return: MarshalAs(UnmanagedType.U1)]
		abstract internal protected bool WorldDraw(WorldDraw draw);

		virtual internal protected void ViewportDraw(ViewportDraw draw) {
		}

		unsafe private protected override ZcMgJig* CreateImpJig() {
			return Module1.ConstructDrawJig(this);
		}
	}

	abstract public class EntityJig : Jig {
		// Fields
		private Entity mEnt;

		protected EntityJig(Entity entity) {
			// The entity is stored as given; the Entity property returns this same instance for
			// the jig's whole life.
			this.mEnt = entity;
		}

		unsafe private protected override ZcMgJig* CreateImpJig() {
			return Module1.ConstructEntityJig(this);
		}

		// Properties
		internal protected Entity Entity {
			get {
				return this.mEnt;
			}
		}

		[return: MarshalAs(UnmanagedType.U1)]
		abstract internal protected bool Update();
	}
}
