/*
 * Tracks a CAD entity together with a cached X/Y position and an erased flag, so that area tests
 * run on the cached numbers. Once erase has deleted the entity, isInArea returns false, and erase
 * and move do nothing.
 */
using System;
using SeldeVia;

namespace soltaRa
{
    class clEntityRef
    {
        private double m_x;
        private double m_y;
        private Entity m_entity;
        private string m_entityName;
        private bool m_erased;

        public string EntityName
        {
            get
            {
                return m_entity.EntityName;
            }
        }

        public Entity Entity
        {
            get
            {
                return m_entity;
            }
        }

        public clEntityRef(double x, double y, string entityName, Entity entity)
        {
            m_x = x;
            m_y = y;
            m_entity = entity;
            m_entityName = entityName;
            m_erased = false;
        }

        /// <summary>
        /// Bounds are inclusive, so a point on any edge counts as inside.
        /// </summary>
        public Boolean isInArea(double leftBottomX, double leftBottomY, double rightTopX, double rightTopY)
        {
            if ((!m_erased) &&
                (m_x >= leftBottomX) && (m_x <= rightTopX) && (m_y >= leftBottomY) && (m_y <= rightTopY))
                return true;

            return false;
        }

        public void erase()
        {
            if (!m_erased)
            {
                m_entity.Delete();
                m_erased = true;
            }
        }

        public void move(Point p1, Point p2)
        {
            if (!m_erased)
            {
                m_entity.Move(p1, p2);
                // The cached position follows the move: going from p1 (0,0) to p2 (10,5) adds 10
                // to X and 5 to Y.
                m_x += p2.x - p1.x;
                m_y += p2.y - p1.y;
            }
        }
    }
}
