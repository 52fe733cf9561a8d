/*
 * Splits a model animator's bone poses into a legs group and an arms group so that different
 * animation controllers can drive the lower and upper parts at once. The legs group is picked by a
 * bone-name list chosen by model type, and every other bone goes to arms. The name lists are
 * static and filled once, on the first BonePoseCollector construction. Each collector keeps its
 * own three BonePose lists, and its Animate methods hand them to AnimationHelper.AnimateBonePoses,
 * which only sets controller, blend controller and blend factor on each bone. RunController
 * instead puts one controller on every bone of an animator.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Xclna.Xna.Animation;

namespace Bash.Utils
{
    public class BonePoseCollector
    {
        /// <summary>
        /// Bone names for the legs group, one list per model type, shared by all instances. Order
        /// within a list has no effect, because the constructor only tests membership with
        /// Contains.
        /// </summary>
        private static System.Collections.Generic.List<string> m_HeroLegBonePoses = new System.Collections.Generic.List<string>();
        private static System.Collections.Generic.List<string> m_EnemyBombLegBonePoses = new System.Collections.Generic.List<string>();
        private static System.Collections.Generic.List<string> m_EnemyGunLegBonePoses = new System.Collections.Generic.List<string>();
        private static System.Collections.Generic.List<string> m_GaragepoortenFirstDoor = new System.Collections.Generic.List<string>();

        /// <summary>
        /// Each bone lands in exactly one of the legs and arms lists, and also in the total list,
        /// in the animator's order.
        /// </summary>
        private System.Collections.Generic.List<BonePose> m_LegBonePoses = new System.Collections.Generic.List<BonePose>();
        private System.Collections.Generic.List<BonePose> m_ArmBonePoses = new System.Collections.Generic.List<BonePose>();
        private System.Collections.Generic.List<BonePose> m_TotalBonePoses = new System.Collections.Generic.List<BonePose>();
        /// <summary>
        /// Guards Initiate, because a second run would add every name again.
        /// </summary>
        private static bool m_Initiated = false;

        private static void Initiate()
        {
            // The hero list also names spine, neck and head bones such as b_rug1, b_nek and
            // b_hoofd, so those follow the legs controller along with the leg chains.
            m_HeroLegBonePoses.Add("h_miniRoot");
            m_HeroLegBonePoses.Add("h_bekken");
            m_HeroLegBonePoses.Add("b_rug1");
            m_HeroLegBonePoses.Add("b_rug2");
            m_HeroLegBonePoses.Add("b_nek");
            m_HeroLegBonePoses.Add("b_heupscharnier_rechts");
            m_HeroLegBonePoses.Add("b_bovenbeen_rechts");
            m_HeroLegBonePoses.Add("b_onderbeen_rechts");
            m_HeroLegBonePoses.Add("b_voet_rechts");
            m_HeroLegBonePoses.Add("b_teen_rechts");
            m_HeroLegBonePoses.Add("b_nub_voet_rechts");
            m_HeroLegBonePoses.Add("b_heupscharnier_links");
            m_HeroLegBonePoses.Add("b_bovenbeen_links");
            m_HeroLegBonePoses.Add("b_onderbeen_links");
            m_HeroLegBonePoses.Add("b_voet_links");
            m_HeroLegBonePoses.Add("b_teen_links");
            m_HeroLegBonePoses.Add("b_nub_voet_links");
            m_HeroLegBonePoses.Add("b_hoofd");
            m_HeroLegBonePoses.Add("h_hoofd");

            // The two enemy lists hold the same kinds of names in a different order; since only
            // membership counts, they group the same bones.
            m_EnemyBombLegBonePoses.Add("h_root");
            m_EnemyBombLegBonePoses.Add("h_bekken");
            m_EnemyBombLegBonePoses.Add("b_voet");
            m_EnemyBombLegBonePoses.Add("b_wiel2_links");
            m_EnemyBombLegBonePoses.Add("b_wiel3_links");
            m_EnemyBombLegBonePoses.Add("b_wiel1_rechts");
            m_EnemyBombLegBonePoses.Add("b_wiel1_links");
            m_EnemyBombLegBonePoses.Add("b_wiel3_rechts");
            m_EnemyBombLegBonePoses.Add("b_wiel2_rechts");
            m_EnemyBombLegBonePoses.Add("h_wiel_controller");
            m_EnemyBombLegBonePoses.Add("h_rupsband1");
            m_EnemyBombLegBonePoses.Add("b_rupsband1");
            m_EnemyBombLegBonePoses.Add("h_rupsband3");
            m_EnemyBombLegBonePoses.Add("b_rupsband3");
            m_EnemyBombLegBonePoses.Add("h_rupsband2");
            m_EnemyBombLegBonePoses.Add("b_rupsband2");
            m_EnemyBombLegBonePoses.Add("h_rupsband4");
            m_EnemyBombLegBonePoses.Add("b_rupsband4");
            m_EnemyBombLegBonePoses.Add("h_rupsband5");
            m_EnemyBombLegBonePoses.Add("b_rupsband5");
            m_EnemyBombLegBonePoses.Add("h_rupsband6");
            m_EnemyBombLegBonePoses.Add("b_rupsband6");
            m_EnemyBombLegBonePoses.Add("h_rupsband7");
            m_EnemyBombLegBonePoses.Add("b_rupsband7");
            m_EnemyBombLegBonePoses.Add("h_rupsband14");
            m_EnemyBombLegBonePoses.Add("b_rupsband8");
            m_EnemyBombLegBonePoses.Add("h_rupsband13");
            m_EnemyBombLegBonePoses.Add("b_rupsband9");
            m_EnemyBombLegBonePoses.Add("h_rupsband8");
            m_EnemyBombLegBonePoses.Add("b_rupsband11");
            m_EnemyBombLegBonePoses.Add("h_rupsband12");
            m_EnemyBombLegBonePoses.Add("b_rupsband10");
            m_EnemyBombLegBonePoses.Add("h_rupsband10");
            m_EnemyBombLegBonePoses.Add("b_rupsband13");
            m_EnemyBombLegBonePoses.Add("h_rupsband9");
            m_EnemyBombLegBonePoses.Add("b_rupsband12");
            m_EnemyBombLegBonePoses.Add("h_rupsband11");
            m_EnemyBombLegBonePoses.Add("b_rupsband14");

            m_EnemyGunLegBonePoses.Add("h_root");
            m_EnemyGunLegBonePoses.Add("h_bekken");
            m_EnemyGunLegBonePoses.Add("b_voet");
            m_EnemyGunLegBonePoses.Add("b_wiel2_links");
            m_EnemyGunLegBonePoses.Add("b_wiel1_links");
            m_EnemyGunLegBonePoses.Add("b_wiel3_links");
            m_EnemyGunLegBonePoses.Add("b_wiel2_rechts");
            m_EnemyGunLegBonePoses.Add("b_wiel1_rechts");
            m_EnemyGunLegBonePoses.Add("b_wiel3_rechts");
            m_EnemyGunLegBonePoses.Add("h_wiel_controller");
            m_EnemyGunLegBonePoses.Add("h_rupsband2");
            m_EnemyGunLegBonePoses.Add("b_rupsband2");
            m_EnemyGunLegBonePoses.Add("h_rupsband1");
            m_EnemyGunLegBonePoses.Add("b_rupsband1");
            m_EnemyGunLegBonePoses.Add("h_rupsband9");
            m_EnemyGunLegBonePoses.Add("b_rupsband12");
            m_EnemyGunLegBonePoses.Add("h_rupsband8");
            m_EnemyGunLegBonePoses.Add("b_rupsband11");
            m_EnemyGunLegBonePoses.Add("h_rupsband10");
            m_EnemyGunLegBonePoses.Add("b_rupsband13");
            m_EnemyGunLegBonePoses.Add("h_rupsband11");
            m_EnemyGunLegBonePoses.Add("b_rupsband14");
            m_EnemyGunLegBonePoses.Add("h_rupsband3");
            m_EnemyGunLegBonePoses.Add("b_rupsband3");
            m_EnemyGunLegBonePoses.Add("h_rupsband4");
            m_EnemyGunLegBonePoses.Add("b_rupsband4");
            m_EnemyGunLegBonePoses.Add("h_rupsband5");
            m_EnemyGunLegBonePoses.Add("b_rupsband5");
            m_EnemyGunLegBonePoses.Add("h_rupsband6");
            m_EnemyGunLegBonePoses.Add("b_rupsband6");
            m_EnemyGunLegBonePoses.Add("h_rupsband7");
            m_EnemyGunLegBonePoses.Add("b_rupsband7");
            m_EnemyGunLegBonePoses.Add("h_rupsband14");
            m_EnemyGunLegBonePoses.Add("b_rupsband8");
            m_EnemyGunLegBonePoses.Add("h_rupsband13");
            m_EnemyGunLegBonePoses.Add("b_rupsband9");
            m_EnemyGunLegBonePoses.Add("h_rupsband12");
            m_EnemyGunLegBonePoses.Add("b_rupsband10");

            // The garage type puts a single named bone in the legs group; every other bone of that
            // model goes to arms.
            m_GaragepoortenFirstDoor.Add("b_garagepoort_rechts");

            m_Initiated = true;
        }

        public BonePoseCollector(ModelAnimator animator, BonePoseModelType modelType)
        {
            // Lazy first-time fill of the static name lists.
            if (!m_Initiated) { Initiate(); }

            System.Collections.Generic.List<string> LEGS = null;

            switch (modelType)
            {
                case BonePoseModelType.HERO:
                    LEGS = m_HeroLegBonePoses;
                    break;
                case BonePoseModelType.ENEMY_BOMB:
                    LEGS = m_EnemyBombLegBonePoses;
                    break;
                case BonePoseModelType.ENEMY_GUN:
                    LEGS = m_EnemyGunLegBonePoses;
                    break;
                case BonePoseModelType.GARAGE_POORTEN:
                    LEGS = m_GaragepoortenFirstDoor;
                    break;
            }

            // A model type with no case leaves LEGS null. The collector then keeps three empty
            // lists, and every Animate call on it does nothing.
            if (LEGS == null)
            {
                return;
            }

            foreach (BonePose bonePose in animator.BonePoses)
            {
                // A bone name missing from the list sends that bone to arms, and a listed name the
                // model lacks simply matches nothing.
                if (LEGS.Contains(bonePose.Name))
                {
                    m_LegBonePoses.Add(bonePose);
                }
                else
                {
                    m_ArmBonePoses.Add(bonePose);
                }

                m_TotalBonePoses.Add(bonePose);
            }
        }

        /// <summary>
        /// With the default arguments the blend controller is null and the blend factor 0. Bones
        /// outside the group keep their current controllers, so calling AnimateLegs and then
        /// AnimateArms gives a split animation, while AnimateTotal overrides both groups.
        /// </summary>
        public void AnimateLegs(IAnimationController controller, IAnimationController blendController = null, float blendFactor = 0)
        {
            AnimationHelper.AnimateBonePoses(m_LegBonePoses, controller, blendController, blendFactor);
        }

        public void AnimateArms(IAnimationController controller, IAnimationController blendController = null, float blendFactor = 0)
        {
            AnimationHelper.AnimateBonePoses(m_ArmBonePoses, controller, blendController, blendFactor);
        }

        public void AnimateTotal(IAnimationController controller, IAnimationController blendController = null, float blendFactor = 0)
        {
            AnimationHelper.AnimateBonePoses(m_TotalBonePoses, controller, blendController, blendFactor);
        }
    }

    public static class AnimationHelper
    {
        /// <summary>
        /// Extension method on ModelAnimator. It sets the controller on every bone and clears the
        /// blend controller, but leaves each bone's BlendFactor as it was.
        /// </summary>
        public static void RunController(this ModelAnimator animator, IAnimationController controller)
        {
            foreach (BonePose bonePose in animator.BonePoses)
            {
                bonePose.CurrentController = controller;
                bonePose.CurrentBlendController = null;
            }
        }

        /// <summary>
        /// Only assigns the three values to each bone in the list. Playback itself happens wherever
        /// the animator reads CurrentController, CurrentBlendController and BlendFactor.
        /// </summary>
        public static void AnimateBonePoses(System.Collections.Generic.List<BonePose> bonePoses, IAnimationController controller, IAnimationController blendController, float blendFactor)
        {
            foreach (BonePose bonePose in bonePoses)
            {
                bonePose.CurrentController = controller;
                bonePose.CurrentBlendController = blendController;
                bonePose.BlendFactor = blendFactor;
            }
        }
    }
}
